' Opens external links in the shell's default handler, falling back to an offline prompt or a
' copy-to-clipboard path, and keeps a rolling in-memory log of timestamped messages. The link
' handler writes to that log when it copies a URL, and the form's disposal releases its designer
' components.
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports WebHeaderVideoOptimizer.Services

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub OpenExternalUrl(url As String)
        If String.IsNullOrWhiteSpace(url) Then
            Return
        End If

        ' When offline, Yes continues to the normal launch, No copies the URL and logs it, and
        ' Cancel or closing the dialog abandons the request.
        If Not UserFriendlyErrorHelper.IsNetworkAvailable() Then
            Dim offlineResult As DialogResult = XtraMessageBox.Show(Me,
                                                                     UserFriendlyErrorHelper.BuildOfflineLinkMessage(url),
                                                                     "オフライン環境のお知らせ",
                                                                     MessageBoxButtons.YesNoCancel,
                                                                     MessageBoxIcon.Information)

            If offlineResult = DialogResult.No Then
                CopyTextToClipboard(url, "URL")
                AppendLog("URLをクリップボードにコピーしました: " & url)
                Return
            ElseIf offlineResult <> DialogResult.Yes Then
                Return
            End If
        End If

        Try
            Dim processInfo As New ProcessStartInfo(url) With {
                .UseShellExecute = True
            }

            ' The Process handle is released at once; the launched browser is not tied to it, and
            ' a Nothing return is tolerated by Using.
            Using startedProcess As Process = Process.Start(processInfo)
            End Using
        Catch ex As Exception
            ' Any launch failure ends here, and the message shows the URL so it can be typed in
            ' manually.
            XtraMessageBox.Show(Me,
                                "既定のブラウザでページを開けませんでした。" & Environment.NewLine &
                                "ブラウザのアドレスバーに以下のURLを入力してアクセスしてください。" & Environment.NewLine & Environment.NewLine &
                                url,
                                "ブラウザ起動エラー",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub AppendLog(line As String)
        If String.IsNullOrWhiteSpace(line) Then
            Return
        End If

        Dim entry As String = String.Format(CultureInfo.InvariantCulture, "[{0:HH:mm:ss}] {1}", DateTime.Now, line)
        _logLines.Add(entry)
        ' Trims the oldest entries so at most 400 remain; with 403 entries, RemoveRange(0, 3)
        ' drops the first three.
        If _logLines.Count > 400 Then
            _logLines.RemoveRange(0, _logLines.Count - 400)
        End If
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub

End Class
