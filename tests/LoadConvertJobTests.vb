''' <summary>
''' Runs FfmpegService on the clips Clips.Make builds: probing, preview-frame extraction, VP9 and
''' AV1 conversion with trim and crossfade, and cancellation. Each conversion test probes the source
''' first and passes that VideoSourceInfo with ConvertOptions to ConvertHeaderVideoAsync. It then
''' probes the written WebM again to check codec, size or length. SyncProgress records reports, or
''' acts on them, on the thread that reports, so the last report and a cancel take effect at once.
''' xUnit builds a new instance for each test, so each test gets its own FfmpegService.
''' </summary>
Public Class LoadConvertJobTests
    Private ReadOnly _service As New FfmpegService()

    <Fact>
    Public Async Function LoadProbesTheClipAndExtractsAPreviewFrame() As Task
        Dim clip = Clips.Make(Clips.NewFolder(), "clip.mp4", 2, withAudio:=False)

        Dim info = Await _service.ProbeVideoAsync(clip, CancellationToken.None)
        Assert.Equal(320, info.Width)
        Assert.Equal(240, info.Height)
        ' Container duration may differ slightly from the 2 s asked of ffmpeg, so a 0.1 s margin
        ' is allowed.
        Assert.InRange(info.DurationSec, 1.9, 2.1)
        Assert.Equal(25.0, info.FrameRate, 2)
        Assert.False(info.HasAudio)

        ' The frame at 1 s must keep the source size. Using disposes the image.
        Using frame = Await _service.ExtractPreviewFrameAsync(clip, 1.0, CancellationToken.None)
            Assert.Equal(New Size(320, 240), frame.Size)
        End Using
    End Function

    <Fact>
    Public Async Function ProbeOfABrokenFileFails() As Task
        Dim broken = Path.Combine(Clips.NewFolder(), "broken.mp4")
        File.WriteAllText(broken, "not a video")
        Dim ex = Await Assert.ThrowsAsync(Of InvalidOperationException)(Function() _service.ProbeVideoAsync(broken, CancellationToken.None))
        Assert.Contains("ffprobe", ex.Message)
    End Function

    <Fact>
    Public Async Function ConvertWritesVp9WebmPosterAndHtmlWithinTarget() As Task
        Dim folder = Clips.NewFolder()
        Dim clip = Clips.Make(folder, "clip.mp4", 2, withAudio:=False)
        Dim source = Await _service.ProbeVideoAsync(clip, CancellationToken.None)
        ' A 0.2 MB target over 2 s, and a 16:9 preset on the 4:3 320x240 source, so the height is
        ' cropped.
        Dim options As New ConvertOptions With {.InputFilePath = clip, .OutputWebmPath = Path.Combine(folder, "clip_header.webm"), .TargetSizeMb = 0.2,
                                                .CropPreset = CropPresetType.Aspect16x9}
        Dim reports As New List(Of ConvertProgressInfo)()

        Dim result = Await _service.ConvertHeaderVideoAsync(source, options, New SyncProgress(reports), CancellationToken.None)

        Dim output = Await _service.ProbeVideoAsync(result.OutputWebmPath, CancellationToken.None)
        Assert.Equal("vp9", output.VideoCodec)
        ' The result's reported size must match what ffprobe finds in the file.
        Assert.Equal(result.OutputWidth, output.Width)
        Assert.Equal(result.OutputHeight, output.Height)
        Assert.True(File.Exists(Path.Combine(folder, "clip_header.webp")))
        Assert.True(result.IsWithinTarget)
        Assert.Contains("clip_header.webm", result.HtmlCode)
        ' The last report must reach 100 percent.
        Assert.Equal(100, reports.Last().OverallPercent)
    End Function

    <Fact>
    Public Async Function ConvertAv1KeepsAudioOfTheTrimmedClipWithCrossfade() As Task
        Dim folder = Clips.NewFolder()
        Dim clip = Clips.Make(folder, "talk.mp4", 4, withAudio:=True)
        Dim source = Await _service.ProbeVideoAsync(clip, CancellationToken.None)
        Dim options As New ConvertOptions With {.InputFilePath = clip, .OutputWebmPath = Path.Combine(folder, "talk_header.webm"), .TargetSizeMb = 0.3,
                                                .Codec = VideoCodecType.Av1, .RemoveAudio = False, .TrimStartSec = 1.0, .TrimEndSec = 3.0, .LoopCrossfadeSec = 0.4}

        ' Progress may be Nothing.
        Dim result = Await _service.ConvertHeaderVideoAsync(source, options, Nothing, CancellationToken.None)

        Dim output = Await _service.ProbeVideoAsync(result.OutputWebmPath, CancellationToken.None)
        Assert.Equal("av1", output.VideoCodec)
        Assert.True(output.HasAudio)
        Assert.InRange(output.DurationSec, result.OutputDurationSec - 0.2, result.OutputDurationSec + 0.2)
        ' The 1 to 3 s trim is 2 s, minus the 0.4 s crossfade, giving 1.6 s. The probed file must
        ' lie within 0.2 s of that.
        Assert.Equal(1.6, result.OutputDurationSec, 3)
    End Function

    <Fact>
    Public Async Function CrossfadeAfterATrimBetweenTwoFramesFinishes() As Task
        Dim folder = Clips.NewFolder()
        Dim clip = Clips.Make(folder, "clip.mp4", 4, withAudio:=False)
        Dim source = Await _service.ProbeVideoAsync(clip, CancellationToken.None)
        ' At 25 fps, frames fall every 0.04 s, so 0.5 and 3.5 lie between frames (0.48 and 0.52,
        ' for instance). The 3 s clip minus 0.5 s gives the 2.3 to 2.7 range checked below.
        Dim options As New ConvertOptions With {.InputFilePath = clip, .OutputWebmPath = Path.Combine(folder, "clip_header.webm"), .TargetSizeMb = 0.2,
                                                .TrimStartSec = 0.5, .TrimEndSec = 3.5, .LoopCrossfadeSec = 0.5}
        ' A hang in pass 1 is cut off by the bound and fails the test as a cancellation.
        Using bound As New CancellationTokenSource(TimeSpan.FromSeconds(60))
            Dim result = Await _service.ConvertHeaderVideoAsync(source, options, Nothing, bound.Token)

            Dim output = Await _service.ProbeVideoAsync(result.OutputWebmPath, CancellationToken.None)
            Assert.InRange(output.DurationSec, 2.3, 2.7)
            Assert.True(File.Exists(options.OutputPosterWebpPath))
        End Using
    End Function

    <Fact>
    Public Async Function CancelDuringTheEncodeLeavesNoOutputs() As Task
        Dim folder = Clips.NewFolder()
        Dim clip = Clips.Make(folder, "long.mp4", 20, withAudio:=False)
        Dim source = Await _service.ProbeVideoAsync(clip, CancellationToken.None)
        ' Default options on a 20 s clip keep the encode running long enough to be cancelled.
        Dim options As New ConvertOptions With {.InputFilePath = clip, .OutputWebmPath = Path.Combine(folder, "long_header.webm")}
        Using cts As New CancellationTokenSource()
            ' Cancels on the first report of 46 percent or more. The report arrives synchronously,
            ' so the cancel happens while the encode is still running.
            Dim progress As New SyncProgress(Nothing, Sub(info) If info.OverallPercent >= 46 Then cts.Cancel())

            Await Assert.ThrowsAnyAsync(Of OperationCanceledException)(Function() _service.ConvertHeaderVideoAsync(source, options, progress, cts.Token))
        End Using
        ' The cancelled run must leave neither the WebM nor the poster behind.
        Assert.False(File.Exists(options.OutputWebmPath))
        Assert.False(File.Exists(options.OutputPosterWebpPath))
    End Function

    ''' <summary>Records reports on the reporting thread (Progress(Of T) would post them later).</summary>
    Private Class SyncProgress
        Implements IProgress(Of ConvertProgressInfo)
        ''' <summary>
        ''' Either field may be Nothing; Report skips whichever is missing.
        ''' </summary>
        Private ReadOnly _reports As List(Of ConvertProgressInfo)
        Private ReadOnly _onReport As Action(Of ConvertProgressInfo)

        Public Sub New(reports As List(Of ConvertProgressInfo), Optional onReport As Action(Of ConvertProgressInfo) = Nothing)
            _reports = reports
            _onReport = onReport
        End Sub

        Public Sub Report(value As ConvertProgressInfo) Implements IProgress(Of ConvertProgressInfo).Report
            _reports?.Add(value)
            _onReport?.Invoke(value)
        End Sub
    End Class
End Class
