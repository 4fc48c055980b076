Imports System.Reflection

Public Class DialogAndActionJobTests
    ''' <summary>
    ''' This log path is new on each run. It reaches the explorer found on PATH through
    ''' EXPLORER_LOG, and tests read its last lines to see which folder or file the app asked to
    ''' open or select.
    ''' </summary>
    Private Shared ReadOnly ExplorerLog As String = Path.Combine(Path.GetTempPath(), "whvo-explorer-" & Guid.NewGuid().ToString("N") & ".log")

    ''' <summary>
    ''' The shared constructor runs once, before the first test of the class. Both variables are set
    ''' for the whole process, so every process the app starts inherits them.
    ''' </summary>
    Shared Sub New()
        ' The Explorer stand-in (stubs/explorer.exe) is found on PATH, as the README's start command sets it.
        Dim stubs = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "stubs"))
        ' The stubs folder goes first so its explorer wins over any other on PATH. The ':' is the
        ' Unix path separator.
        Environment.SetEnvironmentVariable("PATH", stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("EXPLORER_LOG", ExplorerLog)
    End Sub

    ''' <summary>Drops the file on the preview as a user does.</summary>
    Private Shared Sub DropFile(form As MainForm, filePath As String)
        ' FileDrop data holds an array of paths, the same shape a drag from a file manager
        ' carries.
        Dim data As New DataObject(DataFormats.FileDrop, New String() {filePath})
        ' OnDragDrop is protected on Control, so it is reached through reflection. Invoking it
        ' raises DragDrop on picPreview without any real drag loop.
        Dim onDragDrop = GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Position and key state are zero, and both the allowed and the current effect are Copy.
        onDragDrop.Invoke(form.picPreview, New Object() {New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
    End Sub

    ''' <summary>Types into the spin editor as a user does: click in its box, select all, type.</summary>
    Private Shared Sub TypeInto(spin As DevExpress.XtraEditors.SpinEdit, text As String)
        ' The SpinEdit's first child is its inner up-down control. Focusing it stands in for the
        ' user's click, so the focus can later leave the field as it does after typing.
        Dim upDown = spin.Controls(0)
        upDown.Focus()
        ' Single throws unless there is exactly one TextBox, so a changed layout fails here
        ' instead of typing somewhere else.
        Dim box = upDown.Controls.OfType(Of TextBox)().Single()
        box.SelectAll()
        ' The selection is replaced rather than Text being set, so the text goes in through the
        ' box as typed input does.
        box.SelectedText = text
    End Sub

    Private Shared Function Run(script As UiScript) As Boolean
        ' Pumps the UI for up to 120 s until the script is done. The result is true only when the
        ' script finished without reporting its own time-out.
        Return PumpUntil(Function() script.Done, 120000) AndAlso Not script.TimedOut
    End Function

    <Fact>
    Public Sub LogDialogCopiesSavesAndClearsTheMainLog()
        UseTemporarySettingsFolder()
        ' The saved log goes into a folder of its own, so an old file cannot satisfy the checks at
        ' the end.
        Dim saved = Path.Combine(Clips.NewFolder(), "log.txt")
        UiThread.Run(Sub()
                         Using form As New MainForm(), script As New UiScript()
                             form.Show()
                             Dim dialog As ConversionLogDialog = Nothing
                             ' The chain runs in this order: open the log, capture the dialog,
                             ' Copy All and answer its message, then Save. Save opens the file
                             ' dialog that SaveAs fills in, and the save message is answered. Next
                             ' the clipboard is checked, the log cleared and the dialog closed.
                             ' Finally the log is reopened to see that the clear lasted.
                             script.Post(form, Sub() form.bbiShowLog.PerformClick()) _
                                 .OnForm(Of ConversionLogDialog)(Sub(found) dialog = found) _
                                 .Post(form, Sub() dialog.btnCopyAll.PerformClick()).Answer(DialogResult.OK) _
                                 .Post(form, Sub() dialog.btnSaveFile.PerformClick()) _
                                 .Until(Function() SaveAs(saved)).Answer(DialogResult.OK) _
                                 .Until(Function()
                                            ' The start-up line must be on the clipboard, which
                                            ' shows that Copy All took the whole log.
                                            Assert.Contains("アプリケーションを起動しました", Clipboard.GetText())
                                            dialog.btnClearLog.PerformClick()
                                            Assert.Equal("", dialog.memoLog.Text)
                                            dialog.Close()
                                            Return True
                                        End Function) _
                                 .Post(form, Sub() form.bbiShowLog.PerformClick()) _
                                 .OnForm(Of ConversionLogDialog)(Sub(reopened)
                                                                     ' The reopened dialog must also be empty, so
                                                                     ' clearing emptied the main log and not only the
                                                                     ' memo of the first dialog.
                                                                     Assert.Equal("", reopened.memoLog.Text)
                                                                     reopened.Close()
                                                                 End Sub)
                             ' On failure, the messages collected so far are joined into the
                             ' assertion text to show how far the script got.
                             Assert.True(Run(script), "steps left: " & String.Join(" | ", script.Messages))
                             ' Messages are checked by position: the copy message first, then the
                             ' save message.
                             Assert.Contains("コピー完了", script.Messages(0))
                             Assert.Contains("保存完了", script.Messages(1))
                         End Using
                     End Sub)
        Assert.StartsWith("[", File.ReadAllText(saved, Text.Encoding.UTF8))
        Assert.NotEqual(&HEF, File.ReadAllBytes(saved)(0))
    End Sub

    ''' <summary>Drops the clip on a new main window and waits until it is loaded.</summary>
    Private Shared Function OpenWithClip(clip As String) As MainForm
        ' Each form gets a fresh temporary settings folder before it is built.
        UseTemporarySettingsFolder()
        Dim form As New MainForm()
        form.Show()
        DropFile(form, clip)
        ' Start becomes enabled only once the dropped clip has loaded. If it never does, the
        ' status-bar caption goes into the failure text.
        Assert.True(PumpUntil(Function() form.bbiStartConvert.Enabled), "the dropped clip did not load: " & form.bsiStatusMessage.Caption)
        Return form
    End Function

    ''' <summary>Drops the clip on a new main window and converts it with the default choices.</summary>
    Private Shared Function OpenConverted(clip As String) As MainForm
        Dim form = OpenWithClip(clip)
        form.bbiStartConvert.PerformClick()
        Assert.True(PumpUntil(Function() form.bbiCopyHtml.Enabled, 60000), "no conversion result")
        Return form
    End Function

    <Fact>
    Public Sub DropsOfAnUnsupportedOrBrokenFileGiveTheirMessages()
        ' notes.txt is never written, so the unsupported-format message has to come without the
        ' file being read.
        Dim folder = Clips.NewFolder()
        Dim broken = Path.Combine(folder, "broken.mp4")
        ' The .mp4 name gets this file past the type check, and its text content must then give
        ' the damaged-file ("破損") message.
        File.WriteAllText(broken, "not a video")
        UiThread.Run(Sub()
                         UseTemporarySettingsFolder()
                         Using form As New MainForm(), script As New UiScript()
                             form.Show()
                             script.Post(form, Sub() DropFile(form, Path.Combine(folder, "notes.txt"))).Answer(DialogResult.OK) _
                                   .Post(form, Sub() DropFile(form, broken)).Answer(DialogResult.OK)
                             Assert.True(Run(script))
                             Assert.Contains("未対応のファイル形式", script.Messages(0))
                             Assert.Contains("破損", script.Messages(1))
                             ' Neither drop loaded anything, so Start stays disabled.
                             Assert.False(form.bbiStartConvert.Enabled)
                         End Using
                     End Sub)
    End Sub

    <Fact>
    Public Sub SettingsDialogRefusesAShortTrimThenAppliesItsValues()
        ' A 3 s clip gives the trim fields a concrete upper limit.
        Dim clip = Clips.Make(Clips.NewFolder(), "clip.mp4", 3, withAudio:=False)
        UiThread.Run(Sub()
                         Using form = OpenWithClip(clip), script As New UiScript()
                             Dim estimateBefore = form.lblBitrateEstimate.Text
                             Dim dialog As SettingsDialog = Nothing
                             Dim shown As String() = Nothing
                             ' Each OK is clicked after the typing, so the focus leaves the last field first.
                             script.Post(form, Sub() form.bbiOpenSettings.PerformClick()) _
                                 .OnForm(Of SettingsDialog)(Sub(found)
                                                                dialog = found
                                                                ' The first pair, 2 then 1, must be refused with the
                                                                ' 0.5-second message, and the dialog must stay open
                                                                ' (checked at 167).
                                                                TypeInto(dialog.spnTrimStart, "2")
                                                                TypeInto(dialog.spnTrimEnd, "1")
                                                                dialog.btnOk.Focus()
                                                            End Sub) _
                                 .Post(form, Sub() dialog.btnOk.PerformClick()).Answer(DialogResult.OK) _
                                 .Until(Function()
                                            Assert.True(dialog.Visible)
                                            TypeInto(dialog.spnTrimStart, "1")
                                            TypeInto(dialog.spnTrimEnd, "9")
                                            dialog.btnOk.Focus()
                                            ' The fields are read after the focus moves to OK. The
                                            ' expected "1.00" and "3.00" at 181 show that the
                                            ' typed 9 was brought down to the clip's 3 s length.
                                            shown = {dialog.spnTrimStart.Controls(0).Text, dialog.spnTrimEnd.Controls(0).Text}
                                            dialog.cmbCodec.SelectedIndex = 1
                                            dialog.chkRemoveAudio.Checked = False
                                            ' The track value counts tenths of a second: 3 is
                                            ' shown as "0.3 秒".
                                            dialog.trkCrossfade.Value = 3
                                            Assert.Contains("ON（0.3 秒", dialog.lblCrossfadeValue.Text)
                                            Return True
                                        End Function) _
                                 .Post(form, Sub() dialog.btnOk.PerformClick()) _
                                 .Until(Function() Not dialog.Visible)
                             Assert.True(Run(script), "fields after the message: " & String.Join(" / ", shown))
                             Assert.Equal({"1.00", "3.00"}, shown)
                             ' Only one message appears, so the second OK passes validation and
                             ' closes the dialog.
                             Assert.Contains("0.5 秒以上", script.Messages.Single())
                             Assert.False(dialog.Visible)
                             Assert.NotEqual(estimateBefore, form.lblBitrateEstimate.Text)
                             ' The estimate uses the 1 to 3 s trim, which is 2 s, minus the 0.3 s
                             ' crossfade, giving 1.70 s.
                             Assert.Contains("1.70秒", form.lblBitrateEstimate.Text)
                         End Using
                     End Sub)
    End Sub

    <Fact>
    Public Sub ResultAndSourceActionsCopyRevealAndReportWhatCannotOpen()
        Dim clip = Clips.Make(Clips.NewFolder(), "clip.mp4", 1, withAudio:=False)
        ' The output sits beside the source, with the extension dropped and "_header.webm" added.
        Dim webm = Path.ChangeExtension(clip, Nothing) & "_header.webm"
        UiThread.Run(Sub()
                         Using form = OpenConverted(clip), script As New UiScript()

                             form.bbiCopyHtml.PerformClick()
                             Assert.Equal("コピー完了！", form.bbiCopyHtml.Caption)
                             Assert.Equal(form.memoHtmlCode.Text, Clipboard.GetText())
                             ' The caption must turn back to "HTMLコピー" within 5 s.
                             Assert.True(PumpUntil(Function() form.bbiCopyHtml.Caption = "HTMLコピー", 5000))
                             form.memoHtmlCode.SelectionStart = 1
                             form.memoHtmlCode.SelectionLength = 5
                             ' Characters 1 to 5 of the HTML are "video", because the snippet
                             ' begins with "<video" (see HtmlSnippetGeneratorTests).
                             form.bbiCopyHtmlSelected.PerformClick()
                             Assert.Equal("video", Clipboard.GetText())
                             form.bbiSelectAllHtml.PerformClick()
                             ' CR characters are stripped on both sides, so a CRLF-versus-LF
                             ' difference between Text and SelectedText cannot fail the
                             ' comparison.
                             Assert.Equal(form.memoHtmlCode.Text.Replace(vbCr, ""), form.memoHtmlCode.SelectedText.Replace(vbCr, ""))
                             form.bbiCopyOutputWebmPath.PerformClick()
                             Assert.Equal(webm, Clipboard.GetText())
                             form.bbiCopyOutputPosterPath.PerformClick()
                             ' The poster path is the WebM path with a .webp extension.
                             Assert.Equal(Path.ChangeExtension(webm, ".webp"), Clipboard.GetText())
                             form.bbiCopyComparisonText.PerformClick()
                             Assert.Contains("→", Clipboard.GetText())
                             form.bbiCopySourcePath.PerformClick()
                             Assert.Equal(clip, Clipboard.GetText())

                             form.bbiOpenOutputFolder.PerformClick()
                             form.bbiRevealSourceFolder.PerformClick()
                             ' The two Explorer calls run side by side, so their lines may land in either order.
                             Assert.True(PumpUntil(Function() File.Exists(ExplorerLog) AndAlso New HashSet(Of String)(File.ReadAllLines(ExplorerLog).Reverse().Take(2)).SetEquals({"/select," & webm, "/select," & clip}), 10000))

                             ' Playing the output must end in the error message box for opening
                             ' the output WebM.
                             script.Post(form, Sub() form.bbiPlayOutputVideo.PerformClick()).Answer(DialogResult.OK)
                             Assert.True(Run(script))
                             Assert.Contains("出力WebM動画を開く処理中にエラー", script.Messages.Single())
                         End Using
                     End Sub)
    End Sub

    <Fact>
    Public Sub HelpLinksEndInTheirUrlMessageAndAboutShowsNameAndVersion()
        UiThread.Run(Sub()
                         UseTemporarySettingsFolder()
                         Using form As New MainForm(), script As New UiScript()
                             form.Show()
                             script.Post(form, Sub() form.bbiOnlineManual.PerformClick()).Answer(DialogResult.OK) _
                                 .Post(form, Sub() form.bbiAbout.PerformClick()) _
                                 .OnForm(Of AboutForm)(Sub(about)
                                                           Assert.Contains("WebM変換スタジオ", about.lblProductName.Text)
                                                           ' The version must be three dot-separated numbers
                                                           ' after "バージョン ".
                                                           Assert.Matches("^バージョン \d+\.\d+\.\d+$", about.lblVersion.Text)
                                                           Assert.True(about.btnCheckUpdate.Visible AndAlso about.btnOfficialSite.Visible)
                                                           about.Close()
                                                       End Sub)
                             Assert.True(Run(script))
                             ' Newlines are replaced with spaces because '.' in a .NET regex does
                             ' not match a newline, and the URL follows a line break.
                             Assert.Matches("ブラウザ起動エラー: .*https://\S+", script.Messages.Single().Replace(Environment.NewLine, " "))
                         End Using
                     End Sub)
    End Sub

    <Fact>
    Public Sub ExitDuringAConversionAsksCancelsThenClosesAndSaves()
        ' A 20 s clip keeps the conversion running long enough for Close to arrive during it.
        Dim clip = Clips.Make(Clips.NewFolder(), "long.mp4", 20, withAudio:=False)
        UiThread.Run(Sub()
                         ' The form is not put in a Using block; the test waits for it to dispose
                         ' itself after the cancel.
                         Dim form = OpenWithClip(clip)
                         Using script As New UiScript()
                             form.bbiStartConvert.PerformClick()
                             Assert.True(PumpUntil(Function() form.bbiCancelConvert.Enabled))
                             ' Close during a conversion must ask a question, and Yes is the
                             ' answer that cancels and goes on closing.
                             script.Post(form, Sub() form.Close()).Answer(DialogResult.Yes)
                             Assert.True(Run(script))
                             Assert.Contains("変換処理を実行中", script.Messages.Single())
                             Assert.True(PumpUntil(Function() form.IsDisposed, 30000), "the window did not close after the cancel")
                         End Using
                     End Sub)
        ' After closing, the settings file exists, and no WebM output from the cancelled run is
        ' left.
        Assert.True(File.Exists(UserSettingsService.SettingsFilePath))
        Assert.False(File.Exists(Path.ChangeExtension(clip, Nothing) & "_header.webm"))
    End Sub

    <Fact>
    Public Sub ConversionFailureOffersTheLogWhichShowsTheError()
        Dim clip = Clips.Make(Clips.NewFolder(), "clip.mp4", 1, withAudio:=False)
        UiThread.Run(Sub()
                         Using form = OpenWithClip(clip), script As New UiScript()
                             ' The clip is overwritten after it has loaded, so the conversion
                             ' itself fails. The Yes answer accepts the offer to open the log.
                             File.WriteAllText(clip, "no longer a video")
                             script.Post(form, Sub() form.bbiStartConvert.PerformClick()).Answer(DialogResult.Yes) _
                                 .OnForm(Of ConversionLogDialog)(Sub(log)
                                                                     Assert.Contains("エラー", log.memoLog.Text)
                                                                     log.Close()
                                                                 End Sub)
                             Assert.True(Run(script))
                             Assert.Contains("変換ログを開いて詳細を確認しますか", script.Messages.Single())
                             ' A failed conversion leaves no result to copy.
                             Assert.False(form.bbiCopyHtml.Enabled)
                         End Using
                     End Sub)
    End Sub

    <Fact>
    Public Sub DeletedOutputIsReportedMissingAndItsFolderStillOpens()
        Dim clip = Clips.Make(Clips.NewFolder(), "clip.mp4", 1, withAudio:=False)
        Dim webm = Path.ChangeExtension(clip, Nothing) & "_header.webm"
        UiThread.Run(Sub()
                         Using form = OpenConverted(clip), script As New UiScript()
                             ' The output is deleted after conversion. Playing it must report a
                             ' missing file, while opening its folder still works.
                             File.Delete(webm)
                             script.Post(form, Sub() form.bbiPlayOutputVideo.PerformClick()).Answer(DialogResult.OK) _
                                   .Post(form, Sub() form.bbiOpenOutputFolder.PerformClick())
                             Assert.True(Run(script))
                             Assert.Contains("ファイルが見つかりませんでした", script.Messages.Single())
                             ' The last explorer line must be the bare folder path, with no
                             ' /select, since the file is gone.
                             Assert.True(PumpUntil(Function() File.Exists(ExplorerLog) AndAlso File.ReadAllLines(ExplorerLog).Last() = Path.GetDirectoryName(clip), 10000))
                         End Using
                     End Sub)
    End Sub

    ''' <summary>Types the file name into Mono's save dialog and presses its save button.</summary>
    Private Shared Function SaveAs(filePath As String) As Boolean
        ' Until the form named "DialogForm" is open, SaveAs returns False, so the Until step tries
        ' again on a later pump.
        Dim dialog = UiScript.OpenForm(Function(f) f.GetType().Name = "DialogForm")
        If dialog Is Nothing Then Return False
        Dim all = AllControls(dialog).ToList()
        ' The editable combo box is the file-name field of the dialog.
        all.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = filePath
        all.OfType(Of Button)().First(Function(b) b.Text.Contains("Save")).PerformClick()
        Return True
    End Function

    ''' <summary>
    ''' Walks the control tree depth-first, yielding each parent before its children.
    ''' </summary>
    Private Shared Iterator Function AllControls(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandChild In AllControls(child)
                Yield grandChild
            Next
        Next
    End Function
End Class
