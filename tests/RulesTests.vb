''' <summary>
''' Checks the conversion rules that need no ffmpeg run. These are option validation, the duration,
''' crossfade, bitrate and crop arithmetic in BitrateCalculator, and the argument strings from
''' FfmpegCommandBuilder. They also cover the HTML snippet, the display texts of the models, and the
''' error wording and file checks of UserFriendlyErrorHelper. The figures chain together: trim and
''' crossfade give the output length, the length gives the kbps, and those kbps appear in the
''' encoder arguments of FfmpegCommandBuilderTests (1747k and 1683k for 9 s at 2 MB). Small helpers
''' build options with only the fields under test. Only UserFriendlyErrorHelperTests touches the
''' disk, in a temporary folder per test.
''' </summary>
Public Class BitrateCalculatorTests
    Private Shared Function Opts(output As String, Optional targetMb As Double = 2.0, Optional trimStart As Double = 0,
                                 Optional trimEnd As Double = 0, Optional crossfade As Double = 0) As ConvertOptions
        ' Only the output path, target size, trim and crossfade are set; the input path stays
        ' unset.
        Return New ConvertOptions() With {.OutputWebmPath = output, .TargetSizeMb = targetMb,
            .TrimStartSec = trimStart, .TrimEndSec = trimEnd, .LoopCrossfadeSec = crossfade}
    End Function

    <Fact>
    Public Sub ValidateOptionsRefusesMissingSourceOrOptions()
        ' A Nothing source and a source without FilePath give the same not-loaded message.
        Assert.Equal("元動画ファイルが読み込まれていません。", BitrateCalculator.ValidateOptions(Nothing, Opts("/tmp/o.webm")))
        Assert.Equal("元動画ファイルが読み込まれていません。", BitrateCalculator.ValidateOptions(New VideoSourceInfo(), Opts("/tmp/o.webm")))
        ' With a valid source, Nothing options gives the not-initialised message.
        Assert.Equal("変換設定が初期化されていません。",
                     BitrateCalculator.ValidateOptions(New VideoSourceInfo() With {.FilePath = "/tmp/a.mp4", .DurationSec = 10}, Nothing))
    End Sub

    <Theory>
    <InlineData("/tmp/src/a.mp4", "/tmp/out/header.webm", "")>
    <InlineData("/tmp/src/a.mp4", "C:\out\header.webm", "")>
    <InlineData("/tmp/src/a.mp4", "\\server\share\header.webm", "")>
    <InlineData("/tmp/src/a.mp4", " ", "出力先の保存ファイルパスを指定してください。")>
    <InlineData("/tmp/src/a.mp4", "out/header.webm", "ドライブ名から始まるフルパス")>
    <InlineData("/tmp/src/a.mp4", "C:header.webm", "ドライブ名から始まるフルパス")>
    <InlineData("/tmp/src/a.mp4", "/tmp/out/bad" & vbNullChar & ".webm", "使用できない文字")>
    <InlineData("/tmp/src/a.mp4", "/tmp/out/", "使用できない文字")>
    <InlineData("/tmp/src/a.mp4", "/tmp/out/header.mp4", "拡張子「.webm」")>
    <InlineData("/tmp/src/Clip.webm", "/tmp/src/CLIP.WEBM", "同じファイルパスへ直接上書き")>
    <InlineData("/tmp/src/clip.webp", "/tmp/src/../src/clip.webm", "同じファイルパスへ直接上書き")>
    Public Sub ValidateOptionsChecksOutputPath(sourcePath As String, outputPath As String, expectedFragment As String)
        ' A duration of 10 keeps the duration rules out of these rows. Unix, drive-rooted and UNC
        ' outputs all pass, while a blank path, a relative path and the drive-relative
        ' "C:header.webm" are refused. A NUL character and a trailing slash share the
        ' bad-character message. The overwrite check ignores case and resolves "..". In the last
        ' row the output itself differs from the source, but the .webp poster beside it,
        ' /tmp/src/clip.webp, is the source, and that is refused too.
        Dim result = BitrateCalculator.ValidateOptions(New VideoSourceInfo() With {.FilePath = sourcePath, .DurationSec = 10}, Opts(outputPath))
        ' An empty fragment means the result must be exactly "", because Contains("") would accept
        ' any message.
        If expectedFragment = "" Then Assert.Equal("", result) Else Assert.Contains(expectedFragment, result)
    End Sub

    <Theory>
    <InlineData(0.1, 0, 0, 0, "")>
    <InlineData(500, 0, 0, 0, "")>
    <InlineData(0.09, 0, 0, 0, "0.1 MB 〜 500 MB")>
    <InlineData(500.1, 0, 0, 0, "0.1 MB 〜 500 MB")>
    <InlineData(2, 9.5, 0, 0, "")>
    <InlineData(2, 9.6, 0, 0, "0.5 秒以上")>
    <InlineData(2, 3, 3.4, 0, "0.5 秒以上")>
    <InlineData(2, 9.7, 30, 0, "0.5 秒以上")>
    <InlineData(2, 0, 2.5, 1.0, "")>
    <InlineData(2, 0, 2.4, 1.0, "（1.0秒）を使うには、トリミング後の長さが 2.5 秒以上必要です。")>
    Public Sub ValidateOptionsChecksSizeTrimAndCrossfade(targetMb As Double, trimStart As Double, trimEnd As Double, crossfade As Double, expectedFragment As String)
        ' Targets of 0.1 and 500 MB pass while 0.09 and 500.1 fail, so both limits are inclusive.
        ' On the 10 s source, trimming from 9.5 leaves 0.5 s and passes. Trimming from 9.6, from 3
        ' to 3.4, or from 9.7 to 30 (the end capped at 10) leaves 0.4, 0.4 and 0.3 s, and each is
        ' refused. A 1.0 s crossfade needs 2.5 s: 0 to 2.5 passes, and 0 to 2.4 names the 2.5 s
        ' minimum.
        Dim result = BitrateCalculator.ValidateOptions(New VideoSourceInfo() With {.FilePath = "/tmp/src/a.mp4", .DurationSec = 10},
                                                       Opts("/tmp/out/header.webm", targetMb, trimStart, trimEnd, crossfade))
        If expectedFragment = "" Then Assert.Equal("", result) Else Assert.Contains(expectedFragment, result)
    End Sub

    <Theory>
    <InlineData(0, 0, 0, 0)>
    <InlineData(10, 0, 0, 10)>
    <InlineData(10, 2, 6, 4)>
    <InlineData(10, -1, 20, 10)>
    <InlineData(10, 7, 3, 3)>
    <InlineData(10, 12, 0, 0.1)>
    Public Sub ClipDurationAppliesTrimRange(source As Double, trimStart As Double, trimEnd As Double, expected As Double)
        ' A trim end of 0 means the source end (10, 0, 0 gives 10). Out-of-range values are
        ' clamped (-1 to 20 gives 10). A start past the source yields 0.1. Compared to 6 decimals.
        Assert.Equal(expected, BitrateCalculator.CalculateClipDurationSec(source, Opts("", trimStart:=trimStart, trimEnd:=trimEnd)), 6)
    End Sub

    <Fact>
    Public Sub DurationsWithoutOptionsUseWholeSource()
        ' Without options, both durations are the whole source.
        Assert.Equal(12.5, BitrateCalculator.CalculateClipDurationSec(12.5, Nothing))
        Assert.Equal(12.5, BitrateCalculator.CalculateOutputDurationSec(12.5, Nothing))
    End Sub

    <Theory>
    <InlineData(10, 0.04, 0)>
    <InlineData(0.49, 1.0, 0)>
    <InlineData(10, 0.55, 0.55)>
    <InlineData(10, 2.0, 1.2)>
    <InlineData(2.3, 1.0, 0.9)>
    <InlineData(0.5, 1.0, 0.2)>
    Public Sub EffectiveCrossfadeIsCappedAndRoundedDown(clip As Double, requested As Double, expected As Double)
        ' The rows fit this rule: the requested fade is capped at 1.2 s and at 0.4 × clip, rounded
        ' down to 0.05 s, and is 0 for a clip under 0.5 s. So 2.0 on 10 s gives 1.2, 1.0 on 2.3 s
        ' gives 0.92 and then 0.9, and 1.0 on 0.5 s gives 0.2, while 0.04 rounds to 0.
        Assert.Equal(expected, BitrateCalculator.GetEffectiveCrossfadeSec(clip, requested), 6)
    End Sub

    <Theory>
    <InlineData(20, 2, 12, 1.0, 9)>
    <InlineData(10, 0, 2.3, 1.0, 1.4)>
    <InlineData(10, 0, 0, 0, 10)>
    <InlineData(0, 0, 0, 1.0, 0)>
    Public Sub OutputDurationSubtractsEffectiveCrossfade(source As Double, trimStart As Double, trimEnd As Double, crossfade As Double, expected As Double)
        ' Output length is the trimmed clip minus the effective fade. Trimming 2 to 12 on 20 s
        ' gives 10 s, minus 1.0, which is 9. Trimming 0 to 2.3 gives 2.3 s with the fade capped at
        ' 0.9, which is 1.4.
        Assert.Equal(expected, BitrateCalculator.CalculateOutputDurationSec(source, Opts("", 2, trimStart, trimEnd, crossfade)), 6)
    End Sub

    <Theory>
    <InlineData(2, 9, 1747, 1683)>
    <InlineData(0.1, 4, 196, 148)>
    <InlineData(0.1, 9.8, 80, 48)>
    <InlineData(0.1, 15, 52, 40)>
    <InlineData(0.1, 600, 40, 40)>
    <InlineData(0, 9, 0, 0)>
    <InlineData(2, 0.05, 0, 0)>
    Public Sub KbpsKeepReserveAudioShareAndFloor(targetMb As Double, duration As Double, expectedTotal As Integer, expectedVideoWithAudio As Integer)
        ' Expected totals fit target MB × 8192 kbit ÷ seconds × 0.96, rounded down, with a floor
        ' of 40 kbps. For 2 MB over 9 s: 16384 ÷ 9 = 1820.4, × 0.96 = 1747.6, so 1747. For 0.1 MB
        ' over 600 s the result would be near 1, so the floor gives 40. A zero target or a 0.05 s
        ' duration give 0 rather than the floor.
        Assert.Equal(expectedTotal, BitrateCalculator.CalculateTargetKbps(targetMb, duration))
        ' Without audio, the whole total goes to video.
        Assert.Equal(expectedTotal, BitrateCalculator.CalculateVideoKbps(targetMb, duration, False))
        ' With audio, video gets the total minus CalculateAudioKbps(total), floored at 40. So 1747
        ' − 64 = 1683, 196 − 48 = 148, 80 − 32 = 48, and 52 − 32 = 20, which rises to 40.
        Assert.Equal(expectedVideoWithAudio, BitrateCalculator.CalculateVideoKbps(targetMb, duration, True))
    End Sub

    <Theory>
    <InlineData(160, 32)>
    <InlineData(161, 48)>
    <InlineData(300, 48)>
    <InlineData(301, 64)>
    Public Sub AudioKbpsSteps(total As Integer, expected As Integer)
        ' Up to 160 kbps gives 32, from 161 to 300 gives 48, and above 300 gives 64.
        Assert.Equal(expected, BitrateCalculator.CalculateAudioKbps(total))
    End Sub

    <Theory>
    <InlineData(1920, 1080, CropPresetType.Original, 50, "1920x1080+0+0->1920x1080 crop=False scale=False")>
    <InlineData(1921, 1081, CropPresetType.Original, 50, "1920x1080+0+0->1920x1080 crop=True scale=False")>
    <InlineData(1920, 1080, CropPresetType.Fixed1920x600, 50, "1920x600+0+240->1920x600 crop=True scale=False")>
    <InlineData(1920, 1080, CropPresetType.Fixed1280x480, 100, "1920x720+0+360->1280x480 crop=True scale=True")>
    <InlineData(1920, 1080, CropPresetType.Fixed1280x480, 150, "1920x720+0+360->1280x480 crop=True scale=True")>
    <InlineData(1920, 1080, CropPresetType.Fixed1280x480, -20, "1920x720+0+0->1280x480 crop=True scale=True")>
    <InlineData(1920, 1080, CropPresetType.Aspect16x9, 50, "1920x1080+0+0->1920x1080 crop=False scale=False")>
    <InlineData(1920, 1080, CropPresetType.Aspect21x9, 50, "1920x822+0+129->1920x822 crop=True scale=False")>
    <InlineData(2560, 800, CropPresetType.Aspect16x9, 100, "1422x800+569+0->1422x800 crop=True scale=False")>
    <InlineData(3840, 1080, CropPresetType.Fixed1920x600, 0, "3456x1080+192+0->1920x600 crop=True scale=True")>
    Public Sub CropAndScaleFollowPresetAndOffset(w As Integer, h As Integer, preset As CropPresetType, offset As Integer, expected As String)
        ' Original only evens odd sides, so 1921x1081 crops to 1920x1080. A fixed 1280x480 (8:3)
        ' output takes 720 rows of 1920 and moves them through 360 px of slack by offset percent,
        ' held to 0..100 (150 gives 360, −20 gives 0), then scales. With 21:9, 1920·9/21 ≈ 822.9
        ' becomes 822, centred at Y 129. Horizontal crops stay centred whatever the offset:
        ' 2560x800 at 16:9 keeps 1422 px at X 569.
        Dim l = BitrateCalculator.CalculateCropAndScale(w, h, preset, offset)
        Assert.Equal(expected, $"{l.CropWidth}x{l.CropHeight}+{l.CropX}+{l.CropY}->{l.OutputWidth}x{l.OutputHeight} crop={l.RequiresCrop} scale={l.RequiresScale}")
    End Sub
End Class

Public Class FfmpegCommandBuilderTests
    Private Shared Function Src(hasAudio As Boolean, Optional duration As Double = 9) As VideoSourceInfo
        ' The space in the path tests quoting. At 1920x1080, the crop is the full frame,
        ' 1920:1080:0:0.
        Return New VideoSourceInfo() With {.FilePath = "/in/a b.mp4", .Width = 1920, .Height = 1080, .DurationSec = duration, .HasAudio = hasAudio}
    End Function

    Private Shared Function Opts(Optional removeAudio As Boolean = True, Optional codec As VideoCodecType = VideoCodecType.Vp9) As ConvertOptions
        ' By default audio is removed and VP9 is used.
        Return New ConvertOptions() With {.InputFilePath = "/in/a b.mp4", .OutputWebmPath = "/out/x.webm", .RemoveAudio = removeAudio, .Codec = codec}
    End Function

    <Theory>
    <InlineData("a b", """a b""")>
    <InlineData("say ""hi""", """say \""hi\""""")>
    <InlineData(Nothing, """""")>
    Public Sub QuoteArgWrapsAndEscapes(value As String, expected As String)
        ' Wraps the value in quotes and escapes inner quotes with a backslash; Nothing gives an
        ' empty quoted pair.
        Assert.Equal(expected, FfmpegCommandBuilder.QuoteArg(value))
    End Sub

    <Fact>
    Public Sub Vp9FirstPassAnalysesVideoOnly()
        ' -t 9.000 limits the input to the clip length. The rates all come from 1747k: the minimum
        ' is half (873), the maximum ×1.35 (2358), and the buffer ×2 (3494). Crop and setsar stay
        ' even where they change nothing. Pass 1 writes with -an to the null muxer at NUL and uses
        ' the faster -cpu-used 4.
        Assert.Equal("-y -hide_banner -nostats -progress pipe:1 -t 9.000 -i ""/in/a b.mp4"" -vf ""crop=1920:1080:0:0,setsar=1,format=yuv420p"" " &
                     "-c:v libvpx-vp9 -b:v 1747k -minrate 873k -maxrate 2358k -bufsize 3494k -row-mt 1 -tile-columns 2 -deadline good -cpu-used 4 " &
                     "-pass 1 -passlogfile ""/tmp/log"" -an -f null NUL",
                     FfmpegCommandBuilder.BuildEncodePassArgs(Src(True), Opts(), 1, "/tmp/log"))
    End Sub

    <Theory>
    <InlineData(False, True, "-b:v 1683k -minrate 841k -maxrate 2272k -bufsize 3366k", "-c:a libopus -b:a 64k ")>
    <InlineData(True, True, "-b:v 1747k -minrate 873k -maxrate 2358k -bufsize 3494k", "-an ")>
    <InlineData(False, False, "-b:v 1747k -minrate 873k -maxrate 2358k -bufsize 3494k", "-an ")>
    Public Sub Vp9SecondPassKeepsAudioOnlyWhenWantedAndPresent(removeAudio As Boolean, hasAudio As Boolean, expectedRates As String, expectedAudio As String)
        Dim args = FfmpegCommandBuilder.BuildEncodePassArgs(Src(hasAudio), Opts(removeAudio), 2, "/tmp/log")
        ' Pass 2 uses -cpu-used 2 with alt-ref frames and a 25-frame lag. Audio is kept only when
        ' it is both wanted and present. Then video falls to 1683k, its limits follow (841, 2272,
        ' 3366), and 64k Opus is added; otherwise it is -an at the full 1747k.
        Assert.Contains("-c:v libvpx-vp9 " & expectedRates & " -row-mt 1 -tile-columns 2 -deadline good -cpu-used 2 -auto-alt-ref 1 -lag-in-frames 25 -pass 2 -passlogfile ""/tmp/log"" ", args)
        Assert.EndsWith(" " & expectedAudio & "-f webm ""/out/x.webm""", args)
    End Sub

    <Theory>
    <InlineData(1, "-c:v libsvtav1 -preset 6 -b:v 1747k -pass 1 -passlogfile ""/tmp/log"" -an -f null NUL")>
    <InlineData(2, "-c:v libsvtav1 -preset 6 -b:v 1747k -pass 2 -passlogfile ""/tmp/log"" -an -f webm ""/out/x.webm""")>
    Public Sub Av1UsesPlainBitrateWithoutVp9Limits(pass As Integer, expectedTail As String)
        Dim args = FfmpegCommandBuilder.BuildEncodePassArgs(Src(False), Opts(codec:=VideoCodecType.Av1), pass, "/tmp/log")
        Assert.EndsWith(expectedTail, args)
        ' AV1 uses preset 6 and a bare -b:v, with no minimum, maximum or buffer.
        Assert.False(args.Contains("-minrate"))
    End Sub

    <Theory>
    <InlineData(1)>
    <InlineData(2)>
    Public Sub TrimAndCrossfadeBuildLoopGraph(pass As Integer)
        Dim o = Opts(removeAudio:=False)
        ' Trimming 2 to 12 seeks the input with -ss 2 and -t 10. The graph splits the stream into
        ' the opening second (head) and 1 to 10 (main, 9 s). xfade starts at 9 − 1 = 8, so the
        ' head fades in over main's last second, and audio gets the same shape with acrossfade.
        ' The output is 9 s with audio, so both passes use 1683k.
        o.TrimStartSec = 2 : o.TrimEndSec = 12 : o.LoopCrossfadeSec = 1.0
        Dim args = FfmpegCommandBuilder.BuildEncodePassArgs(Src(True, 20), o, pass, "/tmp/log")
        Dim video = "[0:v]crop=1920:1080:0:0,setsar=1,setpts=PTS-STARTPTS,format=yuv420p,split=2[vmain][vhead];[vhead]trim=0:1.000,setpts=PTS-STARTPTS[vh];" &
                    "[vmain]trim=1.000:10.000,setpts=PTS-STARTPTS[vm];[vm][vh]xfade=transition=fade:duration=1.000:offset=8.000,format=yuv420p[vout]"
        Dim audio = ";[0:a]asplit=2[amain][ahead];[ahead]atrim=0:1.000,asetpts=PTS-STARTPTS[ah];" &
                    "[amain]atrim=1.000:10.000,asetpts=PTS-STARTPTS[am];[am][ah]acrossfade=d=1.000[aout]"
        Assert.StartsWith("-y -hide_banner -nostats -progress pipe:1 -ss 2.000 -t 10.000 -i ""/in/a b.mp4"" ", args)
        Assert.Contains("-b:v 1683k ", args)
        ' Pass 1 maps only the video output; the audio branch and Opus appear only in pass 2.
        If pass = 1 Then
            Assert.Contains("-filter_complex """ & video & """ -map ""[vout]"" -c:v", args)
            Assert.False(args.Contains("[aout]"))
        Else
            Assert.Contains("-filter_complex """ & video & audio & """ -map ""[vout]"" -map ""[aout]"" -c:v", args)
            Assert.Contains("-c:a libopus -b:a 64k ", args)
        End If
    End Sub

    <Fact>
    Public Sub FixedPresetCropsAtOffsetAndScales()
        Dim o = Opts()
        o.CropPreset = CropPresetType.Fixed1280x480 : o.VerticalOffsetPercent = 100
        ' Offset 100 puts the 720-row crop at Y 360, which is then scaled with lanczos to
        ' 1280x480.
        Assert.Contains("-vf ""crop=1920:720:0:360,scale=1280:480:flags=lanczos,setsar=1,format=yuv420p"" ",
                        FfmpegCommandBuilder.BuildEncodePassArgs(Src(False), o, 2, "/tmp/log"))
    End Sub

    <Fact>
    Public Sub PosterTakesFirstFrameAsWebp()
        ' Takes the first frame of the WebM as lossy WebP at quality 80.
        Assert.Equal("-y -hide_banner -loglevel error -i ""/o/a b.webm"" -frames:v 1 -c:v libwebp -lossless 0 -compression_level 6 -q:v 80 ""/o/a b.webp""",
                     FfmpegCommandBuilder.BuildPosterWebpArgs("/o/a b.webm", "/o/a b.webp"))
    End Sub

    <Theory>
    <InlineData(12.3456, "12.346")>
    <InlineData(-3, "0.000")>
    Public Sub PreviewFrameSeeksToNonNegativeTime(t As Double, expectedTime As String)
        ' The time is written with three decimals, and negative times become 0. One PNG goes to
        ' stdout through image2pipe.
        Assert.Equal("-y -hide_banner -loglevel error -ss " & expectedTime & " -i ""/in/a.mp4"" -frames:v 1 -f image2pipe -vcodec png -",
                     FfmpegCommandBuilder.BuildPreviewFrameArgs("/in/a.mp4", t))
    End Sub
End Class

Public Class HtmlSnippetGeneratorTests
    <Fact>
    Public Sub UsesEscapedBareFileNames()
        ' Directories are dropped from both names. In the poster, the quote and angle brackets
        ' become entities. In src, # and % are percent-encoded, & becomes &amp;, and the space
        ' stays.
        Dim html = HtmlSnippetGenerator.GenerateHeaderVideoHtml("/site/a#b&c 50%.webm", "/site/p""<x>.webp", 1920, 600)
        Assert.Equal("<video autoplay muted loop playsinline preload=""metadata"" poster=""p&quot;&lt;x&gt;.webp"" width=""1920"" height=""600"" " &
                     "style=""width:100%;height:auto;object-fit:cover;display:block;"">" & Environment.NewLine &
                     "  <source src=""a%23b&amp;c 50%25.webm"" type=""video/webm"">" & Environment.NewLine & "</video>", html)
    End Sub
End Class

Public Class ModelTextTests
    <Theory>
    <InlineData(10485760, 2621440, 2.5, 2.5, 75.0, True, "10.00 MB → 2.50 MB（75.0% 軽量化）")>
    <InlineData(10485760, 2097153, 2.0, 2.00000095367431640625, 79.99999046325684, False, "10.00 MB → 2.00 MB（80.0% 軽量化）")>
    <InlineData(2097152, 3145728, 2.0, 3.0, -50.0, False, "2.00 MB → 3.00 MB")>
    <InlineData(0, 2621440, 3.0, 2.5, 0.0, True, "0.0 KB (0.00 MB) → 2.50 MB（0.0% 軽量化）")>
    Public Sub ConvertResultComparesOutputWithSourceAndTarget(sourceBytes As Long, outBytes As Long, targetMb As Double,
                                                              expectedMb As Double, expectedReduction As Double, expectedWithin As Boolean, expectedSummary As String)
        ' Megabytes are bytes ÷ 1048576. In row 2, one byte over 2 MB is 2.00000095 MB and misses
        ' the 2.0 target, though it is shown as 2.00 MB and 80.0%. In row 3 the output is larger,
        ' so the reduction is −50% and no reduction text appears. In row 4, a zero source gives 0%
        ' and is shown as 0.0 KB.
        Dim r As New ConvertResult() With {.SourceSizeBytes = sourceBytes, .OutputWebmBytes = outBytes, .TargetSizeMb = targetMb}
        Assert.Equal(expectedMb, r.OutputWebmMb, 9)
        Assert.Equal(expectedReduction, r.ReductionPercent, 6)
        Assert.Equal(expectedWithin, r.IsWithinTarget)
        Assert.Equal(expectedSummary, r.ComparisonSummaryText)
    End Sub

    <Theory>
    <InlineData(-1L, "0 KB")>
    <InlineData(0L, "0.0 KB (0.00 MB)")>
    <InlineData(512000L, "500.0 KB (0.49 MB)")>
    <InlineData(1048576L, "1.00 MB")>
    <InlineData(1572864L, "1.50 MB")>
    Public Sub FormatByteSizeSwitchesToMbAtOneMb(bytes As Long, expected As String)
        ' −1 gives "0 KB". Below 1 MiB, KB is shown with MB in brackets: 512000 bytes is 500.0 KB,
        ' and 0.488 MB prints as 0.49. From 1048576 bytes on, only MB is shown.
        Assert.Equal(expected, VideoSourceInfo.FormatByteSize(bytes))
        Assert.Equal(expected, New VideoSourceInfo() With {.FileSizeBytes = bytes}.FileSizeDisplay)
    End Sub

    <Theory>
    <InlineData(1920, 1080, "1920 × 1080 px")>
    <InlineData(0, 1080, "-")>
    <InlineData(1920, 0, "-")>
    Public Sub ResolutionNeedsBothSides(w As Integer, h As Integer, expected As String)
        ' Both sides must be above zero, or "-" is shown.
        Assert.Equal(expected, New VideoSourceInfo() With {.Width = w, .Height = h}.ResolutionDisplay)
    End Sub

    <Theory>
    <InlineData(0, "-")>
    <InlineData(65.46, "01:05.4 (65.46秒)")>
    <InlineData(59.99, "00:59.9 (59.99秒)")>
    <InlineData(3725.46, "01:02:05.4 (3725.46秒)")>
    Public Sub DurationShowsHoursOnlyFromOneHour(seconds As Double, expected As String)
        ' Tenths are cut, not rounded: 59.99 shows as 00:59.9 rather than 01:00.0. Hours appear
        ' only from 3600 s.
        Assert.Equal(expected, New VideoSourceInfo() With {.DurationSec = seconds}.DurationDisplay)
    End Sub

    <Theory>
    <InlineData(23.976, "23.98 fps")>
    <InlineData(0, "-")>
    Public Sub FrameRateUsesTwoDecimals(fps As Double, expected As String)
        Assert.Equal(expected, New VideoSourceInfo() With {.FrameRate = fps}.FrameRateDisplay)
    End Sub

    <Theory>
    <InlineData(Nothing, "残り時間 計算中...")>
    <InlineData(0.5, "まもなく完了")>
    <InlineData(-3.0, "まもなく完了")>
    <InlineData(1.0, "残り約 00:01")>
    <InlineData(125.0, "残り約 02:05")>
    <InlineData(3599.0, "残り約 59:59")>
    <InlineData(3600.0, "残り約 1時間00分")>
    <InlineData(3725.0, "残り約 1時間02分")>
    Public Sub RemainingTextByMagnitude(seconds As Double?, expected As String)
        Dim info As New ConvertProgressInfo()
        ' Left unset, the remaining time reads as still being calculated.
        If seconds.HasValue Then info.EstimatedRemaining = TimeSpan.FromSeconds(seconds.Value)
        ' Under 1 s, negatives included, reads as almost done. Below an hour the form is mm:ss
        ' (125 gives 02:05). From 3600 on it is hours and minutes, with seconds dropped (3725
        ' gives 1時間02分).
        Assert.Equal(expected, info.FormattedRemainingText)
    End Sub
End Class

Public Class UserFriendlyErrorHelperTests
    Implements IDisposable

    ''' <summary>
    ''' The HResult given to IOExceptions that must count as sharing violations.
    ''' </summary>
    Private Const SharingViolation As Integer = -2147024864
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own folder, which Dispose
    ''' deletes with its contents.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "hvo-rules-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    Public Shared Iterator Function ClassifiedErrors() As IEnumerable(Of Object())
        Dim inUse = "【原因】対象ファイルが他のアプリ"
        Dim denied = "【原因】ファイルまたはフォルダへのアクセス権限が不足"
        Dim network = "【原因】ネットワークまたは共有フォルダへ接続できませんでした"
        Dim disk = "【原因】保存先ドライブ（または一時作業フォルダ）の空き容量が不足"
        ' The in-use cause is found by HResult, also on an inner exception, and by the message
        ' text of an UnauthorizedAccessException.
        Yield New Object() {New IOException("x", SharingViolation), inUse}
        Yield New Object() {New Exception("outer", New IOException("x", -2147024863)), inUse}
        Yield New Object() {New UnauthorizedAccessException("The process cannot access the file because it is being used by another process."), inUse}
        ' Any other UnauthorizedAccessException, and an IOException reading "Permission denied",
        ' give the access cause.
        Yield New Object() {New UnauthorizedAccessException("x"), denied}
        Yield New Object() {New IOException("Permission denied"), denied}
        ' A WebException, or an inner IOException with the HResult given here, gives the network
        ' cause.
        Yield New Object() {New System.Net.WebException("x"), network}
        Yield New Object() {New Exception("outer", New IOException("x", -2147024843)), network}
        ' The disk-full cause is found either by HResult or by the "No space left on device" text.
        Yield New Object() {New IOException("x", -2147024784), disk}
        Yield New Object() {New IOException("No space left on device"), disk}
        Yield New Object() {New PathTooLongException("x"), "【原因】フォルダ階層またはファイル名が長すぎます。"}
        Yield New Object() {New FileNotFoundException("gone.mp4 missing"), "【原因】指定されたファイルまたはフォルダが見つかりませんでした。"}
        Yield New Object() {New DirectoryNotFoundException("no dir"), "【原因】指定されたファイルまたはフォルダが見つかりませんでした。"}
        ' An ffmpeg-style parse error in the message gives the damaged-video cause.
        Yield New Object() {New Exception("moov atom not found"), "【原因】動画ファイルが破損しているか"}
    End Function

    <Theory>
    <MemberData(NameOf(ClassifiedErrors))>
    Public Sub FormatExceptionMessageExplainsCause(ex As Exception, expectedCause As String)
        ' The action word heads the message: "<action>に失敗しました。", a blank line, then the cause.
        Dim message = UserFriendlyErrorHelper.FormatExceptionMessage(ex, "変換")
        Assert.StartsWith("変換に失敗しました。" & Environment.NewLine & Environment.NewLine & expectedCause, message)
        ' Not-found errors also end with the original message after 【詳細】.
        If TypeOf ex Is FileNotFoundException OrElse TypeOf ex Is DirectoryNotFoundException Then Assert.EndsWith("【詳細】" & ex.Message, message)
    End Sub

    <Fact>
    Public Sub FormatExceptionMessageKeepsOwnMessagesAndFallsBackToDetails()
        Assert.Equal("変換中に不明なエラーが発生しました。", UserFriendlyErrorHelper.FormatExceptionMessage(Nothing, "変換"))
        Dim own = "入力動画ファイルが他のアプリで排他ロックされているため読み込めません。"
        ' A message that is already the app's own in-use text comes back unchanged, despite its
        ' HResult.
        Assert.Equal(own, UserFriendlyErrorHelper.FormatExceptionMessage(New IOException(own, SharingViolation), "変換"))
        ' An unclassified error gives "<action>中にエラーが発生しました。", a blank line, 【詳細内容】, and the
        ' message.
        Assert.Equal("読込中にエラーが発生しました。" & Environment.NewLine & Environment.NewLine & "【詳細内容】" & Environment.NewLine & "boom",
                     UserFriendlyErrorHelper.FormatExceptionMessage(New InvalidOperationException("boom"), "読込"))
    End Sub

    <Fact>
    Public Sub IsFileInUseChecksHResultsDownTheInnerChain()
        Assert.False(UserFriendlyErrorHelper.IsFileInUseException(Nothing))
        Assert.True(UserFriendlyErrorHelper.IsFileInUseException(New IOException("x", SharingViolation)))
        Assert.True(UserFriendlyErrorHelper.IsFileInUseException(New Exception("a", New Exception("b", New IOException("x", -2147024863)))))
        ' Only HResults along the inner chain count here; unlike the wording at 845, message text
        ' alone is not enough.
        Assert.False(UserFriendlyErrorHelper.IsFileInUseException(New IOException("being used by another process")))
    End Sub

    <Theory>
    <InlineData(Nothing, False)>
    <InlineData("  ", False)>
    <InlineData("\\server\share\a.mp4", True)>
    <InlineData("/tmp/a.mp4", False)>
    <InlineData("a.mp4", False)>
    Public Sub IsNetworkPathRecognisesUnc(filePath As String, expected As Boolean)
        ' Only UNC paths count as network paths; Nothing, blank, Unix and relative paths do not.
        Assert.Equal(expected, UserFriendlyErrorHelper.IsNetworkPath(filePath))
    End Sub

    <Fact>
    Public Sub EnsureInputFileReadableReportsMissingFiles()
        Assert.Equal("動画ファイルのパスが指定されていません。",
                     Assert.Throws(Of InvalidOperationException)(Sub() UserFriendlyErrorHelper.EnsureInputFileReadable(" ")).Message)
        Dim missing = Path.Combine(dir, "none.mp4")
        ' A missing file raises FileNotFoundException, whose FileName holds the path.
        Dim ex = Assert.Throws(Of FileNotFoundException)(Sub() UserFriendlyErrorHelper.EnsureInputFileReadable(missing))
        Assert.Equal("指定された動画ファイルが見つかりません（移動または削除された可能性があります）。", ex.Message)
        Assert.Equal(missing, ex.FileName)
    End Sub

    <Fact>
    Public Sub EnsureInputFileReadableAcceptsSharedReadersButNotExclusiveLock()
        Dim file = Path.Combine(dir, "in.mp4")
        IO.File.WriteAllBytes(file, {1, 2, 3})
        ' Another handle sharing read and write does not stop the check; one with FileShare.None
        ' makes it fail with the lock message.
        Using New FileStream(file, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
            UserFriendlyErrorHelper.EnsureInputFileReadable(file)
        End Using
        Using New FileStream(file, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Dim ex = Assert.Throws(Of IOException)(Sub() UserFriendlyErrorHelper.EnsureInputFileReadable(file))
            Assert.StartsWith("入力動画ファイルが他のアプリ（動画編集ソフトや変換ツール等）で排他ロックされているため読み込めません。", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub EnsureOutputWritableRejectsBlankPathOrBareFileName()
        Assert.Equal("出力先の保存ファイルパスを指定してください。",
                     Assert.Throws(Of InvalidOperationException)(Sub() UserFriendlyErrorHelper.EnsureOutputWritable("", "")).Message)
        ' A bare file name has no folder, so it gets the folder message rather than being written
        ' to the current directory.
        Assert.Equal("保存先フォルダのパスが正しくありません。",
                     Assert.Throws(Of InvalidOperationException)(Sub() UserFriendlyErrorHelper.EnsureOutputWritable("header.webm", "")).Message)
    End Sub

    <Fact>
    Public Sub EnsureOutputWritableCreatesFolderAndLeavesNoTestFile()
        Dim folder = Path.Combine(dir, "new", "sub")
        ' Both missing folder levels are created. Empty shows that the writability check leaves no
        ' file behind.
        UserFriendlyErrorHelper.EnsureOutputWritable(Path.Combine(folder, "header.webm"), Path.Combine(folder, "header.webp"))
        Assert.True(Directory.Exists(folder))
        Assert.Empty(Directory.GetFileSystemEntries(folder))
    End Sub

    <Fact>
    Public Sub EnsureOutputWritableRefusesReadOnlyOutput()
        Dim webm = Path.Combine(dir, "header.webm")
        IO.File.WriteAllText(webm, "old")
        ' An existing read-only output is refused with UnauthorizedAccessException before anything
        ' is written.
        IO.File.SetAttributes(webm, FileAttributes.ReadOnly)
        Dim ex = Assert.Throws(Of UnauthorizedAccessException)(Sub() UserFriendlyErrorHelper.EnsureOutputWritable(webm, ""))
        Assert.StartsWith("保存先ファイル「header.webm」は読み取り専用属性", ex.Message)
    End Sub

    <Theory>
    <InlineData("header.webm")>
    <InlineData("header.webp")>
    Public Sub EnsureOutputWritableRefusesOutputInUse(lockedName As String)
        Dim webm = Path.Combine(dir, "header.webm"), webp = Path.Combine(dir, "header.webp")
        IO.File.WriteAllText(webm, "old") : IO.File.WriteAllText(webp, "old")
        ' Locking either the WebM or the WebP blocks the check, and the error counts as in-use.
        ' Once the lock is released the same call passes, and the old content is still there.
        Using New FileStream(Path.Combine(dir, lockedName), FileMode.Open, FileAccess.Read, FileShare.None)
            Dim ex = Assert.Throws(Of IOException)(Sub() UserFriendlyErrorHelper.EnsureOutputWritable(webm, webp))
            Assert.StartsWith("保存先ファイル「" & lockedName & "」が他のアプリ", ex.Message)
            Assert.True(UserFriendlyErrorHelper.IsFileInUseException(ex))
        End Using
        UserFriendlyErrorHelper.EnsureOutputWritable(webm, webp)
        Assert.Equal("old", IO.File.ReadAllText(webm))
    End Sub
End Class
