Namespace Models
''' <summary>
''' ユーザーごとのアプリケーション設定。
''' </summary>
<Serializable>
Public Class UserAppSettings
    ''' <summary>ウィンドウ位置・サイズを保存済みかどうか</summary>
    Public Property HasSavedWindowBounds As Boolean = False

    ''' <summary>保存されたウィンドウ左座標</summary>
    Public Property WindowLeft As Integer = 0

    ''' <summary>保存されたウィンドウ上座標</summary>
    Public Property WindowTop As Integer = 0

    ''' <summary>保存されたウィンドウ幅</summary>
    Public Property WindowWidth As Integer = 980

    ''' <summary>保存されたウィンドウ高さ</summary>
    Public Property WindowHeight As Integer = 760

    ''' <summary>最大化状態</summary>
    Public Property IsMaximized As Boolean = False

    ''' <summary>スプリッター位置</summary>
    Public Property SplitterDistance As Integer = 250

    ''' <summary>最後に開いた入力フォルダ</summary>
    Public Property LastInputDirectory As String = String.Empty

    ''' <summary>最後に使用した出力フォルダ</summary>
    Public Property LastOutputDirectory As String = String.Empty

    ''' <summary>前回の目標容量 MB</summary>
    Public Property LastTargetSizeMb As Double = 2.0

    ''' <summary>前回選択したコーデック（VideoCodecType の Integer 表現）</summary>
    Public Property LastCodecIndex As Integer = 0

    ''' <summary>前回選択したクロッププリセット（CropPresetType の Integer 表現）</summary>
    Public Property LastCropPresetIndex As Integer = 0

    ''' <summary>前回の音声削除設定</summary>
    Public Property LastRemoveAudio As Boolean = True
End Class
End Namespace
