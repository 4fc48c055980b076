' Shows a conversion log in a memo box and lets the user copy it to the clipboard, save it as a
' text file, or clear it. The constructor loads the text through SetLogText, which scrolls to the
' end and refreshes the buttons. The clear button empties the memo and then runs the caller's
' callback, so the caller can discard its own copy of the log. The dialog owns its form icon and
' disposes of it when the form is disposed.
Imports System.Globalization
Imports System.Text
Imports DevExpress.XtraEditors
Imports WebHeaderVideoOptimizer.Services

''' <summary>
''' 動画変換の処理履歴ログを表示・コピー・保存するためのダイアログです。
''' </summary>
Public Class ConversionLogDialog
    ''' <summary>
    ''' Callback run after the memo is cleared. It may be Nothing, in which case clearing affects
    ''' only this dialog.
    ''' </summary>
    Private ReadOnly _onClearRequested As Action
    ''' <summary>
    ''' Kept in a field so the Disposed handler can release the icon together with the form.
    ''' </summary>
    Private _appIcon As Drawing.Icon = Nothing

    ''' <summary>
    ''' Opens with an empty log and no clear callback, so all three buttons start disabled.
    ''' </summary>
    Public Sub New()
        Me.New(String.Empty, Nothing)
    End Sub

    Public Sub New(logText As String, onClearRequested As Action)
        InitializeComponent()

        _onClearRequested = onClearRequested
        _appIcon = AppIconHelper.LoadAppIcon()
        If _appIcon IsNot Nothing Then
            Me.Icon = _appIcon
        End If
        SvgIconProvider.ApplyToButton(btnCopyAll, SvgIconKey.CopyPath, 15)
        SvgIconProvider.ApplyToButton(btnSaveFile, SvgIconKey.SaveLog, 15)
        SvgIconProvider.ApplyToButton(btnClearLog, SvgIconKey.ClearItem, 15)
        SetLogText(logText)
    End Sub

    Private Sub ConversionLogDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner)
    End Sub
    Private Sub ConversionLogDialog_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If _appIcon IsNot Nothing Then
            _appIcon.Dispose()
            _appIcon = Nothing
        End If
    End Sub

    ''' <summary>
    ''' ダイアログに表示するログテキストを更新します。
    ''' </summary>
    Public Sub SetLogText(logText As String)
        ' Nothing is turned into an empty string, so the length and whitespace checks that follow
        ' never see Nothing.
        memoLog.Text = If(logText Is Nothing, String.Empty, logText)
        ' Moving the caret to the end before ScrollToCaret brings the newest lines into view.
        memoLog.SelectionStart = memoLog.Text.Length
        memoLog.ScrollToCaret()
        UpdateButtonsState()
    End Sub

    Private Sub UpdateButtonsState()
        ' A log holding only spaces or line breaks counts as empty.
        Dim hasLog As Boolean = Not String.IsNullOrWhiteSpace(memoLog.Text)
        btnCopyAll.Enabled = hasLog
        btnSaveFile.Enabled = hasLog
        btnClearLog.Enabled = hasLog
    End Sub

    Private Sub btnCopyAll_Click(sender As Object, e As EventArgs) Handles btnCopyAll.Click
        ' Returns silently on a blank log, following the same rule that disables the button.
        If String.IsNullOrWhiteSpace(memoLog.Text) Then
            Return
        End If

        Try
            Clipboard.SetText(memoLog.Text)
            XtraMessageBox.Show(Me, "変換ログをクリップボードへコピーしました。", "コピー完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            XtraMessageBox.Show(Me, "クリップボードが他のアプリで使用中のためコピーできませんでした。数秒おいて再度お試しください。", "コピーエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnSaveFile_Click(sender As Object, e As EventArgs) Handles btnSaveFile.Click
        If String.IsNullOrWhiteSpace(memoLog.Text) Then
            Return
        End If

        Using dialog As New SaveFileDialog()
            dialog.Title = "変換ログの保存先を指定"
            dialog.Filter = "テキストファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*"
            dialog.DefaultExt = "txt"
            ' The invariant culture keeps the timestamp in the file name as plain digits whatever
            ' the user's locale.
            dialog.FileName = $"convert_log_{DateTime.Now.ToString("yyyyMMdd_HHmmss", CultureInfo.InvariantCulture)}.txt"

            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            Try
                ' UTF8Encoding(False) writes the file without a byte order mark.
                IO.File.WriteAllText(dialog.FileName, memoLog.Text, New UTF8Encoding(False))
                XtraMessageBox.Show(Me, "変換ログを保存しました。" & Environment.NewLine & dialog.FileName, "保存完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                XtraMessageBox.Show(Me, UserFriendlyErrorHelper.FormatExceptionMessage(ex, "ログファイルの保存"), "ログ保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub btnClearLog_Click(sender As Object, e As EventArgs) Handles btnClearLog.Click
        memoLog.Text = String.Empty
        ' The callback is skipped when none was given. Buttons are refreshed afterwards, so all
        ' three become disabled.
        _onClearRequested?.Invoke()
        UpdateButtonsState()
    End Sub
End Class
