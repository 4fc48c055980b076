Namespace Models
''' <summary>
''' クロップ枠と出力解像度を合わせて保持する値オブジェクト。
''' </summary>
Public Class CropScaleLayout
    ''' <summary>クロップ枠の左上 X 座標（ソース画素）</summary>
    Public Property CropX As Integer

    ''' <summary>クロップ枠の左上 Y 座標（ソース画素）</summary>
    Public Property CropY As Integer

    ''' <summary>クロップ枠の幅（ソース画素）</summary>
    Public Property CropWidth As Integer

    ''' <summary>クロップ枠の高さ（ソース画素）</summary>
    Public Property CropHeight As Integer

    ''' <summary>出力横幅（画素）</summary>
    Public Property OutputWidth As Integer

    ''' <summary>出力縦幅（画素）</summary>
    Public Property OutputHeight As Integer

    ''' <summary>クロップを実行するか</summary>
    Public Property RequiresCrop As Boolean

    ''' <summary>出力解像度へスケールを行うか</summary>
    Public Property RequiresScale As Boolean
End Class
End Namespace
