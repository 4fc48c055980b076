' The engine files in bin/ are replaced here and used by the other jobs' tests: no test runs in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Runs against stubs/engine-server/engine-server.sh, which .ci/run starts before the tests.</summary>
Public Class EngineSetupJobTests
    ''' <summary>The served checksum file, in the stand-in server's state folder.</summary>
    Private Shared ReadOnly ServedChecksumPath As String = Path.Combine(
        If(Environment.GetEnvironmentVariable("TMPDIR"), "/tmp"), "engine-server-stand-in", "www", "ffmpeg", "builds", "ffmpeg-release-essentials.zip.sha256")

    <Fact>
    Public Async Function AutoSetupDownloadsVerifiesAndPlacesEngineThatProbesAClip() As Task
        ' Both tools are deleted first, so the setup has to download, verify and place them again.
        File.Delete(FfmpegLocator.FfmpegExePath)
        File.Delete(FfmpegLocator.FfprobeExePath)

        ' A Nothing progress is allowed.
        Await FfmpegAutoSetupService.SetupEngineAsync(Nothing, CancellationToken.None)

        Assert.True(FfmpegLocator.AreToolsAvailable())
        ' Probing a real clip proves the placed ffprobe works. The width of 320 comes from
        ' Clips.Make.
        Dim info = Await New FfmpegService().ProbeVideoAsync(Clips.Make(Clips.NewFolder(), "clip.mp4", 1, withAudio:=False), CancellationToken.None)
        Assert.Equal(320, info.Width)
    End Function

    <Fact>
    Public Async Function CancelDuringTheDownloadEndsCancelled() As Task
        Using cts As New CancellationTokenSource()
            Dim progress As New CancelOnDownload(cts)
            Await Assert.ThrowsAnyAsync(Of OperationCanceledException)(Function() FfmpegAutoSetupService.SetupEngineAsync(progress, cts.Token))
            ' SawDownload shows the cancel came during the download range of the progress, not
            ' before it started.
            Assert.True(progress.SawDownload)
        End Using
    End Function

    <Fact>
    Public Async Function ChecksumMismatchLeavesBinUntouched() As Task
        ' The good checksum is kept so Finally can restore it. Later tests use the same served
        ' files.
        Dim goodChecksum = File.ReadAllText(ServedChecksumPath)
        ' Last-write times per file; equal dictionaries afterwards mean no file in bin/ was added,
        ' removed or rewritten.
        Dim before = Directory.GetFiles(FfmpegLocator.BinDirectoryPath).ToDictionary(Function(f) f, Function(f) File.GetLastWriteTimeUtc(f))
        ' A different 64-character value replaces the real SHA-256 text, so verification must
        ' fail.
        File.WriteAllText(ServedChecksumPath, New String("0"c, 64))
        Try
            Dim ex = Await Assert.ThrowsAsync(Of InvalidOperationException)(Function() FfmpegAutoSetupService.SetupEngineAsync(Nothing, CancellationToken.None))
            Assert.Contains("SHA-256 と一致しない", ex.Message)
        Finally
            File.WriteAllText(ServedChecksumPath, goodChecksum)
        End Try
        Dim after = Directory.GetFiles(FfmpegLocator.BinDirectoryPath).ToDictionary(Function(f) f, Function(f) File.GetLastWriteTimeUtc(f))
        Assert.Equal(before, after)
    End Function

    <Fact>
    Public Sub SetupDialogWrapsItsMessageAndALongError()
        ' A package that is not a zip, served with its own hash, fails with a message wider than the error label.
        Dim servedZip = ServedChecksumPath.Substring(0, ServedChecksumPath.Length - ".sha256".Length)
        Dim goodZip = File.ReadAllBytes(servedZip)
        Dim goodChecksum = File.ReadAllText(ServedChecksumPath)
        ' 4096 bytes of 7 are not a zip.
        Dim junk = Enumerable.Repeat(CByte(7), 4096).ToArray()
        File.WriteAllBytes(servedZip, junk)
        Using sha = System.Security.Cryptography.SHA256.Create()
            ' The hash of the junk is written as hex without dashes, so the checksum check passes
            ' and the failure has to come from extracting.
            File.WriteAllText(ServedChecksumPath, BitConverter.ToString(sha.ComputeHash(junk)).Replace("-", ""))
        End Using
        Try
            UiThread.Run(Sub()
                             Using dialog As New FfmpegSetupDialog(False)
                                 dialog.Show()
                                 ' The message must fit before setup starts; its height goes into
                                 ' the failure text.
                                 Assert.True(ShowsWholeText(dialog.lblMessage), "message: " & dialog.lblMessage.Height)
                                 dialog.btnStartSetup.PerformClick()
                                 Assert.True(PumpUntil(Function() dialog.lblError.Visible, 60000))
                                 Assert.Contains("展開できませんでした", dialog.lblError.Text)
                                 Assert.True(ShowsWholeText(dialog.lblError), "error: " & dialog.lblError.Height)
                             End Using
                         End Sub)
        Finally
            File.WriteAllBytes(servedZip, goodZip)
            File.WriteAllText(ServedChecksumPath, goodChecksum)
        End Try
    End Sub

    ''' <summary>True when the label is tall enough for its text wrapped at its width.</summary>
    Private Shared Function ShowsWholeText(label As DevExpress.XtraEditors.LabelControl) As Boolean
        ' Measures the text word-wrapped at the label's inner width with unlimited height.
        ' NoPrefix keeps '&' from being taken as a mnemonic marker.
        Dim wrapped = TextRenderer.MeasureText(label.Text, label.Appearance.Font, New Size(label.Width - label.Padding.Horizontal, Integer.MaxValue), TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix)
        Return label.Height - label.Padding.Vertical >= wrapped.Height
    End Function

    ''' <summary>Cancels as soon as the download reports its first progress (5 to 80 percent).</summary>
    Private Class CancelOnDownload
        Implements IProgress(Of EngineSetupProgress)
        Private ReadOnly _cts As CancellationTokenSource
        Public SawDownload As Boolean

        Public Sub New(cts As CancellationTokenSource)
            _cts = cts
        End Sub

        Public Sub Report(value As EngineSetupProgress) Implements IProgress(Of EngineSetupProgress).Report
            ' Reports from 5 up to, but not including, 80 percent are taken as the download; the
            ' first one sets the flag and cancels.
            If value.Percent >= 5 AndAlso value.Percent < 80 Then
                SawDownload = True
                _cts.Cancel()
            End If
        End Sub
    End Class
End Class
