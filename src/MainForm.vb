' Handles the main window's startup, closing, DPI scaling and layout for a tool that converts
' header videos to WebM. The constructor sets up icons, context menus, drag-and-drop and action
' enabled states. Load restores saved settings and window bounds, recalculates the UI and only
' then sets _isFormLoaded, so the resize and splitter handlers start re-laying out. Closing during
' a conversion asks for confirmation and, except at Windows shutdown, cancels the conversion and
' refuses this close. Otherwise closing cancels pending work, saves settings, and disposes the
' copy timer, the preview token and the preview image.
Imports System.Drawing
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraBars
Imports WebHeaderVideoOptimizer.Models
Imports WebHeaderVideoOptimizer.Services

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainForm
    Inherits XtraForm

    ''' <summary>
    ''' Widths in 96-DPI units, scaled by DeviceDpi / 96 in splitMain_SplitterMoving; at 144 DPI the
    ''' allowed range becomes 345 to 390 pixels.
    ''' </summary>
    Private Const LeftPaneMinWidthLogical As Integer = 230
    Private Const LeftPaneDefaultWidthLogical As Integer = 250
    Private Const LeftPaneMaxWidthLogical As Integer = 260
    Private Const CustomSizePresetIndex As Integer = 4
    ''' <summary>
    ''' How long a preview refresh waits for a newer request, in milliseconds.
    ''' </summary>
    Private Const PreviewRefreshDebounceMs As Integer = 250
    Private Shared ReadOnly SupportedExtensions As String() = {".mp4", ".mov", ".webm", ".m4v", ".mkv"}

    Private ReadOnly _ffmpegService As New FfmpegService()
    Private ReadOnly _logLines As New List(Of String)()

    Private _userSettings As New UserAppSettings()
    Private _currentSource As VideoSourceInfo = Nothing
    Private _lastResult As ConvertResult = Nothing

    Private _convertCts As System.Threading.CancellationTokenSource = Nothing
    Private _previewExtractCts As System.Threading.CancellationTokenSource = Nothing
    Private _isConverting As Boolean = False
    ''' <summary>
    ''' Gates layout in the Resize and SplitterMoved handlers, so the resizes raised while settings
    ''' and window bounds are restored in Load do no layout work.
    ''' </summary>
    Private _suppressOptionEvents As Boolean = False
    Private _isFormLoaded As Boolean = False
    ''' <summary>
    ''' Set once the user agrees to stop a running conversion; while it and _isConverting are both
    ''' true, every further close attempt is refused without asking again.
    ''' </summary>
    Private _closeAfterConvertCancel As Boolean = False
    Private _copyFeedbackTimer As System.Windows.Forms.Timer = Nothing
    ''' <summary>
    ''' Cancelled once when the form closes and never recreated.
    ''' </summary>
    Private ReadOnly _formClosingCts As New System.Threading.CancellationTokenSource()

    Private _selectedCodec As VideoCodecType = VideoCodecType.Vp9

    Private _trimStartSec As Double = 0.0
    Private _trimEndSec As Double = 0.0
    Private _loopCrossfadeSec As Double = 0.0
    Private _removeAudio As Boolean = True
    Private _outputWebmPath As String = String.Empty

    Private components As System.ComponentModel.IContainer

    ' ---------------------------------------------------------------------
    ' ライフサイクル
    ' ---------------------------------------------------------------------

    Public Sub New()
        InitializeComponent()
        AppIconHelper.ApplyFormIcon(Me)
        Me.Text = "ヘッダー動画 目標容量WebM変換スタジオ by WELDALIA"
        ApplySvgIcons()
        InitializeContextMenus()
        InitializeDragDropRecursive(Me)
        SyncActionEnabledStates()
    End Sub

    ''' <summary>
    ''' Settings must be loaded before they are applied. AdjustResponsiveDpiLayout is called once
    ''' here because Resize is still being ignored at this point.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        _userSettings = UserSettingsService.Load()
        ApplySavedSettingsAndWindowBounds()
        UpdateUiCalculations()
        AdjustResponsiveDpiLayout()
        SyncActionEnabledStates()
        _isFormLoaded = True

        AppendLog("アプリケーションを起動しました。動画ファイル（MP4 / MOV / WebM）を右のプレビュー枠へドロップしてください。")
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If _isConverting Then
            ' A close is already waiting on cancellation, so the repeated request is simply
            ' blocked.
            If _closeAfterConvertCancel Then
                e.Cancel = True
                Return
            End If

            Dim result = XtraMessageBox.Show(
                Me,
                "現在動画の変換処理を実行中です。処理を中断して終了しますか？",
                "終了確認",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question)

            If result <> DialogResult.Yes Then
                e.Cancel = True
                Return
            End If

            ' Windows のシャットダウン/再起動/ログオフ時は ExitWindowsDialog が
            ' 完了しないため、CloseReason で即時中断と待機ダイアログの抑止を使い分ける
            If _isConverting AndAlso e.CloseReason <> CloseReason.WindowsShutDown Then
                ' Cancels the conversion but keeps the form open, since a finished conversion can
                ' no longer be awaited once the window is gone.
                _closeAfterConvertCancel = True
                e.Cancel = True
                CancelConvert()
                Return
            End If

            ' Windows シャットダウン中の場合は直ちにキャンセルして終了を許可する
            If _convertCts IsNot Nothing Then
                _convertCts.Cancel()
            End If
        End If

        ' Runs on every close that gets this far, so any work listening to this token stops before
        ' the resources below are released.
        _formClosingCts.Cancel()

        SaveCurrentUserSettings()

        If _copyFeedbackTimer IsNot Nothing Then
            _copyFeedbackTimer.Stop()
            _copyFeedbackTimer.Dispose()
            _copyFeedbackTimer = Nothing
        End If

        If _previewExtractCts IsNot Nothing Then
            _previewExtractCts.Cancel()
            _previewExtractCts.Dispose()
            _previewExtractCts = Nothing
        End If

        ' The image is detached from the picture box before it is disposed, so the control never
        ' holds or paints a disposed image.
        If picPreview.Image IsNot Nothing Then
            Dim previewImage = picPreview.Image
            picPreview.Image = Nothing
            previewImage.Dispose()
        End If
    End Sub

    ' ---------------------------------------------------------------------
    ' DPI 対応レイアウト
    ' ---------------------------------------------------------------------

    Protected Overrides Sub OnDpiChanged(e As DpiChangedEventArgs)
        MyBase.OnDpiChanged(e)
        AdjustResponsiveDpiLayout()
    End Sub

    Private Sub MainForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If _isFormLoaded Then
            AdjustResponsiveDpiLayout()
        End If
    End Sub

    Private Sub splitMain_SplitterMoving(sender As Object, e As SplitterCancelEventArgs) Handles splitMain.SplitterMoving
        ' Clamped to at least 1, so below 96 DPI the range stays at its logical size and never
        ' shrinks.
        Dim scaleFactor As Single = Math.Max(1.0F, Me.DeviceDpi / 96.0F)
        Dim minWidth As Integer = CInt(LeftPaneMinWidthLogical * scaleFactor)
        Dim maxWidth As Integer = CInt(LeftPaneMaxWidthLogical * scaleFactor)

        ' An out-of-range drag is cancelled and the splitter snaps to the nearest bound; dragging
        ' to 500 at 96 DPI sets the distance to 260.
        If e.SplitX > maxWidth OrElse e.SplitX < minWidth Then
            e.Cancel = True
            Dim clamped As Integer = Math.Max(minWidth, Math.Min(maxWidth, e.SplitX))
            ' Assigned only when the value differs, which avoids raising further splitter events
            ' for no change.
            If splitMain.SplitterDistance <> clamped Then
                splitMain.SplitterDistance = clamped
            End If
        End If
    End Sub

    Private Sub splitMain_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles splitMain.SplitterMoved
        If _isFormLoaded Then
            AdjustResponsiveDpiLayout()
        End If
    End Sub

    Private Sub barManagerMain_HighlightedLinkChanged(sender As Object, e As HighlightedLinkChangedEventArgs) Handles barManagerMain.HighlightedLinkChanged
        ' Guards against the dock control being gone while the form is torn down.
        If barDockControlBottom Is Nothing OrElse barDockControlBottom.IsDisposed Then
            Return
        End If

        ' The hand cursor shows only while the credit status item is the highlighted link; a null
        ' event or link falls back to the default cursor.
        Dim isCreditHighlighted As Boolean = (e IsNot Nothing AndAlso e.Link IsNot Nothing AndAlso ReferenceEquals(e.Link.Item, bbiStatusCredit))
        barDockControlBottom.Cursor = If(isCreditHighlighted, Cursors.Hand, Cursors.Default)
    End Sub

End Class
