' Checks whether the FFmpeg tools are present and, when asked, runs the engine auto-setup on a
' background task while showing its progress. The constructor picks the idle view through
' RefreshInitialView. The start button creates a CancellationTokenSource, runs
' FfmpegAutoSetupService.SetupEngineAsync through Task.Run, and turns success, cancellation or
' failure into label and button states. _isRunning and _cts are shared with the cancel button and
' FormClosing, which cancel the token instead of closing while a run is active.
Imports System.Threading
Imports WebHeaderVideoOptimizer.Services

Public Class FfmpegSetupDialog
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' When True, a successful setup closes the dialog with OK after a short pause. When False, the
    ''' dialog stays open in its ready state. The parameterless constructor passes True.
    ''' </summary>
    Private ReadOnly _autoCloseOnSuccess As Boolean
    Private _appIcon As System.Drawing.Icon = Nothing

    ' Kept only to either cancel mid-download or block the X-button while
    ' a download is in progress.
    Private _cts As CancellationTokenSource = Nothing
    ''' <summary>
    ''' Set when a run starts and cleared in its Finally block. It blocks a second run and puts the
    ''' close button and FormClosing into cancel mode.
    ''' </summary>
    Private _isRunning As Boolean = False

    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(autoCloseOnSuccess As Boolean)
        InitializeComponent()
        _autoCloseOnSuccess = autoCloseOnSuccess
        ' A loaded icon is owned by the dialog and released in the Disposed handler; if none is
        ' loaded, the default form icon remains.
        _appIcon = AppIconHelper.LoadAppIcon()
        If _appIcon IsNot Nothing Then Me.Icon = _appIcon
        RefreshInitialView()
    End Sub

    Private Sub FfmpegSetupDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Placement happens in Load rather than the constructor because Owner is only known once
        ' the form is being shown.
        FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner)
        ' RefreshInitialView chose AcceptButton to suit the current state, so giving it initial
        ' focus makes Enter and the focused button agree.
        Dim defaultControl = TryCast(Me.AcceptButton, Control)
        If defaultControl IsNot Nothing Then Me.ActiveControl = defaultControl
    End Sub

    Private Sub FfmpegSetupDialog_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        If _cts IsNot Nothing Then
            _cts.Dispose()
            _cts = Nothing
        End If
        If _appIcon IsNot Nothing Then
            _appIcon.Dispose()
            _appIcon = Nothing
        End If
    End Sub

    Private Sub FfmpegSetupDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' While a download is in flight, the X button should cancel the
        ' download rather than silently pretend it succeeded. The background
        ' task notices the cancellation and produces a normal "canceled"
        ' end state.
        If _isRunning Then
            If _cts IsNot Nothing AndAlso Not _cts.IsCancellationRequested Then
                _cts.Cancel()
                lblStatus.Text = "処理を中断しています..."
                btnCancelOrClose.Enabled = False
            End If
            ' The close is refused even when cancellation was already requested, so repeated close
            ' attempts keep the form open until the run ends.
            e.Cancel = True
        End If
    End Sub

    ' ------------------------------------------------------------------
    ' View state
    ' ------------------------------------------------------------------

    ''' <summary>
    ''' Sets the dialog back to its initial idle state. When the tools are
    ''' already present, the success banner and footer wording reflect that;
    ''' otherwise the user is offered the one-click auto-setup.
    ''' </summary>
    Private Sub RefreshInitialView()
        If FfmpegLocator.AreToolsAvailable() Then
            lblTitle.Text = "動画変換エンジンは準備完了しています"
            lblMessage.Text = "動画の読み込みと最適化変換をすぐにご利用いただけます。" &
                              "再セットアップが必要な場合のみ下のボタンを押してください。"
            lblStatus.Appearance.ForeColor = UiPalette.SuccessText
            lblStatus.Text = "状態：準備完了"
            prgSetup.Position = 100

            btnStartSetup.Text = "動画変換エンジンを再準備する"
            btnCancelOrClose.Text = "閉じる"
            Me.AcceptButton = btnCancelOrClose
        Else
            lblTitle.Text = "動画変換エンジンを準備します"
            lblMessage.Text = "動画を変換するためのエンジン（FFmpeg）を準備します。" &
                              "下のボタンを押すと、配布サイト gyan.dev から約110MBをダウンロードして" &
                              "自動でセットアップします（初回のみ）。"
            lblStatus.Appearance.ForeColor = UiPalette.MainNavy
            lblStatus.Text = "下のボタンを押すと自動準備を開始します。"
            prgSetup.Position = 0

            btnStartSetup.Text = "動画変換エンジンを自動準備する"
            btnCancelOrClose.Text = "キャンセル"
            Me.AcceptButton = btnStartSetup
        End If

        lblError.Visible = False
        lblError.Text = String.Empty
    End Sub

    ' ------------------------------------------------------------------
    ' Button handlers
    ' ------------------------------------------------------------------

    Private Async Sub btnStartSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartSetup.Click
        ' Stops re-entry, such as a second click that arrives before the button is disabled.
        If _isRunning Then Return

        _isRunning = True
        _cts = New CancellationTokenSource()

        lblError.Visible = False
        lblError.Text = String.Empty
        lblStatus.Appearance.ForeColor = UiPalette.MainNavy
        lblStatus.Text = "準備を開始しています..."
        prgSetup.Position = 0
        btnStartSetup.Enabled = False
        btnCancelOrClose.Text = "キャンセル"
        btnCancelOrClose.Enabled = True

        ' Progress created here on the UI thread captures its synchronization context.
        ' OnProgressReported therefore runs on the UI thread even though the setup runs inside
        ' Task.Run.
        Dim progress As New Progress(Of EngineSetupProgress)(AddressOf OnProgressReported)
        Dim succeeded As Boolean = False
        ' The token is copied to a local because the Finally block disposes and clears _cts while
        ' the lambda may still need the token.
        Dim token As CancellationToken = _cts.Token

        Try
            Await Task.Run(Function() FfmpegAutoSetupService.SetupEngineAsync(progress, token))
            succeeded = True
            prgSetup.Position = 100
            lblStatus.Appearance.ForeColor = UiPalette.SuccessText
            lblStatus.Text = "準備完了（動画変換エンジンをセットアップしました）"
            btnStartSetup.Text = "準備完了"
            btnCancelOrClose.Text = "閉じる"
        Catch ex As OperationCanceledException
            prgSetup.Position = 0
            lblStatus.Appearance.ForeColor = UiPalette.WarningText
            lblStatus.Text = "自動準備をキャンセルしました。"
            btnStartSetup.Text = "動画変換エンジンを自動準備する"
            btnStartSetup.Enabled = True
            btnCancelOrClose.Text = "閉じる"
            btnCancelOrClose.Enabled = True
        Catch ex As Exception
            prgSetup.Position = 0
            lblStatus.Appearance.ForeColor = UiPalette.ErrorText
            lblStatus.Text = "自動準備を完了できませんでした。"
            lblError.Text = ex.Message
            lblError.Visible = True
            btnStartSetup.Text = "再試行する"
            btnStartSetup.Enabled = True
            btnCancelOrClose.Text = "閉じる"
            btnCancelOrClose.Enabled = True
        Finally
            ' Cleared before the auto-close path, so FormClosing does not refuse the Me.Close call
            ' below.
            _isRunning = False
            If _cts IsNot Nothing Then
                _cts.Dispose()
                _cts = Nothing
            End If
        End Try

        If Not succeeded Then Return

        If _autoCloseOnSuccess Then
            ' The 650 ms pause keeps the completed state visible. The form may be closed and
            ' disposed during the await, hence the IsDisposed check.
            Await Task.Delay(650)
            If Me.IsDisposed Then Return
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            btnStartSetup.Text = "動画変換エンジンを再準備する"
            btnStartSetup.Enabled = True
            btnCancelOrClose.Enabled = True
            Me.AcceptButton = btnCancelOrClose
            btnCancelOrClose.Select()
        End If
    End Sub

    Private Sub btnCancelOrClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelOrClose.Click
        If _isRunning Then
            If _cts IsNot Nothing AndAlso Not _cts.IsCancellationRequested Then
                ' The button is disabled so it cannot be pressed again while the task winds down.
                ' The cancellation catch enables it again.
                btnCancelOrClose.Enabled = False
                lblStatus.Text = "処理を中断しています..."
                _cts.Cancel()
            End If
        Else
            ' The result follows whether the tools are present, so closing after an earlier
            ' successful run still reports OK.
            Me.DialogResult = If(FfmpegLocator.AreToolsAvailable(),
                                 DialogResult.OK,
                                 DialogResult.Cancel)
            Me.Close()
        End If
    End Sub

    ' ------------------------------------------------------------------
    ' Progress sink
    ' ------------------------------------------------------------------

    Private Sub OnProgressReported(ByVal info As EngineSetupProgress)
        ' A report that arrives after the form is disposed is dropped.
        If info Is Nothing OrElse Me.IsDisposed Then Return
        ' The percent is clamped to the bar's range, so 120 becomes 100 and -5 becomes 0.
        prgSetup.Position = Math.Max(0, Math.Min(100, info.Percent))
        ' DetailText is shown when it is non-empty; otherwise StatusText is shown.
        lblStatus.Text = If(String.IsNullOrEmpty(info.DetailText),
                            info.StatusText,
                            info.DetailText)
    End Sub

End Class
