' Builds the argument strings for ffprobe and ffmpeg. These cover probing a source as JSON,
' grabbing a PNG preview frame to stdout, the two encode passes, and extracting a WebP poster from
' the finished WebM. The encode builder takes its durations, bitrates and crop layout from
' BitrateCalculator, so the ffmpeg arguments use the same numbers as validation and the size
' budget. Pass 1 must run before pass 2 with the same pass-log prefix, since pass 2 reads the
' statistics pass 1 writes. The poster can be taken only once pass 2 has produced the WebM.
Imports System.Globalization
Imports WebHeaderVideoOptimizer.Models

Namespace Services

    ''' <summary>
    ''' ffprobe / ffmpeg に渡すコマンドライン引数生成を担当するユーティリティ。
    ''' </summary>
    Public NotInheritable Class FfmpegCommandBuilder

        Private Sub New()
        End Sub

        Public Shared Function QuoteArg(value As String) As String
            If value Is Nothing Then Return """"""
            ' Wraps the value in double quotes and escapes embedded quotes with a backslash; null
            ' becomes an empty quoted argument.
            Return """" & value.Replace("""", "\""") & """"
        End Function

        Public Shared Function BuildProbeArgs(inputPath As String) As String
            Return String.Format(CultureInfo.InvariantCulture, "-v error -show_streams -show_format -of json {0}", QuoteArg(inputPath))
        End Function

        Public Shared Function BuildPreviewFrameArgs(inputPath As String, timeSec As Double) As String
            Dim t = Math.Max(0.0, timeSec)
            ' Negative times clamp to 0, -ss before -i seeks the input, and the single PNG frame
            ' goes to stdout through "-".
            Return String.Format(CultureInfo.InvariantCulture, "-y -hide_banner -loglevel error -ss {0:F3} -i {1} -frames:v 1 -f image2pipe -vcodec png -", t, QuoteArg(inputPath))
        End Function

        Public Shared Function BuildEncodePassArgs(source As VideoSourceInfo, options As ConvertOptions, passNumber As Integer, passLogPrefix As String) As String
            Dim trimStartSec = Math.Max(0.0, options.TrimStartSec)
            Dim clipDur = BitrateCalculator.CalculateClipDurationSec(source.DurationSec, options)
            Dim xfSec = BitrateCalculator.GetEffectiveCrossfadeSec(clipDur, options.LoopCrossfadeSec)
            ' Matches BitrateCalculator.CalculateOutputDurationSec and is kept local so the filter
            ' offsets use the same figures as the bitrate math.
            Dim outputDur = Math.Max(0.1, clipDur - xfSec)
            Dim includeAudio = Not options.RemoveAudio AndAlso source.HasAudio
            Dim targetKbps = BitrateCalculator.CalculateTargetKbps(options.TargetSizeMb, outputDur)
            Dim videoKbps = BitrateCalculator.CalculateVideoKbps(options.TargetSizeMb, outputDur, includeAudio)
            ' Derived from the same total used inside CalculateVideoKbps, so video plus audio
            ' comes to the target rate unless the video floor applies.
            Dim audioKbps = BitrateCalculator.CalculateAudioKbps(targetKbps)
            Dim layout = BitrateCalculator.CalculateCropAndScale(source.Width, source.Height, options.CropPreset, options.VerticalOffsetPercent)

            Dim args As New System.Text.StringBuilder()
            ' -progress pipe:1 writes key=value progress lines to stdout for the caller to read.
            args.Append("-y -hide_banner -nostats -progress pipe:1 ")
            If trimStartSec > 0.001 Then
                args.AppendFormat(CultureInfo.InvariantCulture, "-ss {0:F3} ", trimStartSec)
            End If
            ' -t limits reading to the trimmed clip, counted from the seek point.
            args.AppendFormat(CultureInfo.InvariantCulture, "-t {0:F3} ", clipDur)
            args.AppendFormat(CultureInfo.InvariantCulture, "-i {0} ", QuoteArg(options.InputFilePath))

            Dim cropScaleChain = BuildCropScaleFilterChain(layout)

            If xfSec > 0.04 Then
                ' The tail fade starts at clip − 2×crossfade. With an 8 s clip and a 1 s
                ' crossfade, the head is 0–1, the main part is 1–8 and the offset is 6. The 7 s
                ' result ends by fading into the first second, so the last frame leads back into
                ' the first.
                Dim mainDur = Math.Max(0.05, clipDur - 2.0 * xfSec)
                Dim filterComplex As New System.Text.StringBuilder()
                ' Both branches come from one split after the format conversion, so xfade receives
                ' inputs of equal size and pixel format. The timestamps start at 0 before the split:
                ' after an input seek the first frame may not, and the head would then hold a frame
                ' fewer than the fade, so xfade would wait for good.
                filterComplex.AppendFormat(CultureInfo.InvariantCulture,
                    "[0:v]{0},setpts=PTS-STARTPTS,format=yuv420p,split=2[vmain][vhead];" &
                    "[vhead]trim=0:{1:F3},setpts=PTS-STARTPTS[vh];" &
                    "[vmain]trim={1:F3}:{2:F3},setpts=PTS-STARTPTS[vm];" &
                    "[vm][vh]xfade=transition=fade:duration={1:F3}:offset={3:F3},format=yuv420p[vout]",
                    cropScaleChain, xfSec, clipDur, mainDur)
                ' Audio is filtered and mapped only in pass 2.
                If passNumber = 2 Then
                    If includeAudio Then
                        filterComplex.AppendFormat(CultureInfo.InvariantCulture,
                            ";[0:a]asplit=2[amain][ahead];" &
                            "[ahead]atrim=0:{0:F3},asetpts=PTS-STARTPTS[ah];" &
                            "[amain]atrim={0:F3}:{1:F3},asetpts=PTS-STARTPTS[am];" &
                            "[am][ah]acrossfade=d={0:F3}[aout]",
                            xfSec, clipDur)
                    End If
                End If
                args.AppendFormat(CultureInfo.InvariantCulture, "-filter_complex {0} -map ""[vout]"" ", QuoteArg(filterComplex.ToString()))
                If passNumber = 2 AndAlso includeAudio Then
                    args.Append("-map ""[aout]"" ")
                End If
            Else
                args.AppendFormat(CultureInfo.InvariantCulture, "-vf {0} ", QuoteArg(cropScaleChain & ",format=yuv420p"))
            End If

            ' VP9 rate bounds around the target: 5553 kbps gives a minimum of 2776, a maximum of
            ' 7496 and a buffer of 11106.
            Dim minRateKbps = Math.Max(16, CInt(Math.Floor(videoKbps * 0.5)))
            Dim maxRateKbps = Math.Max(videoKbps, CInt(Math.Floor(videoKbps * 1.35)))
            Dim bufSizeKbps = Math.Max(64, videoKbps * 2)

            If options.Codec = VideoCodecType.Av1 Then
                ' SVT-AV1 receives only the average rate; the minimum, maximum and buffer values
                ' are not used on this path.
                args.AppendFormat(CultureInfo.InvariantCulture, "-c:v libsvtav1 -preset 6 -b:v {0}k -pass {1} -passlogfile {2} ", videoKbps, passNumber, QuoteArg(passLogPrefix))
            Else
                ' Pass 1 analyses with the faster cpu-used 4, and pass 2 encodes with the slower
                ' 2.
                Dim cpuUsed As Integer = If(passNumber = 1, 4, 2)
                args.AppendFormat(CultureInfo.InvariantCulture, "-c:v libvpx-vp9 -b:v {0}k -minrate {1}k -maxrate {2}k -bufsize {3}k -row-mt 1 -tile-columns 2 -deadline good -cpu-used {4} ",
                    videoKbps, minRateKbps, maxRateKbps, bufSizeKbps, cpuUsed)
                If passNumber = 2 Then
                    ' Alternate reference frames with a 25-frame lookahead are turned on only for
                    ' the final pass.
                    args.Append("-auto-alt-ref 1 -lag-in-frames 25 ")
                End If
                args.AppendFormat(CultureInfo.InvariantCulture, "-pass {0} -passlogfile {1} ", passNumber, QuoteArg(passLogPrefix))
            End If

            If passNumber = 1 Then
                ' Pass 1 は映像解析専用なので音声・container 指定を付けない
                args.Append("-an -f null NUL")
            Else
                If includeAudio Then
                    args.AppendFormat(CultureInfo.InvariantCulture, "-c:a libopus -b:a {0}k ", audioKbps)
                Else
                    args.Append("-an ")
                End If
                args.AppendFormat(CultureInfo.InvariantCulture, "-f webm {0}", QuoteArg(options.OutputWebmPath))
            End If

            Return args.ToString()
        End Function

        Public Shared Function BuildPosterWebpArgs(outputWebmPath As String, outputWebpPath As String) As String
            ' Takes the first frame of the encoded WebM as a lossy WebP at quality 80, so this
            ' must run after pass 2.
            Return String.Format(CultureInfo.InvariantCulture, "-y -hide_banner -loglevel error -i {0} -frames:v 1 -c:v libwebp -lossless 0 -compression_level 6 -q:v 80 {1}", QuoteArg(outputWebmPath), QuoteArg(outputWebpPath))
        End Function

        Private Shared Function BuildCropScaleFilterChain(layout As CropScaleLayout) As String
            Dim filters As New List(Of String)
            ' The crop is always emitted, even when it covers the whole frame; for example,
            ' crop=1920:600:0:240.
            filters.Add(String.Format(CultureInfo.InvariantCulture, "crop={0}:{1}:{2}:{3}", layout.CropWidth, layout.CropHeight, layout.CropX, layout.CropY))
            If layout.RequiresScale Then
                filters.Add(String.Format(CultureInfo.InvariantCulture, "scale={0}:{1}:flags=lanczos", layout.OutputWidth, layout.OutputHeight))
            End If
            ' setsar=1 marks pixels as square, so players keep the cropped aspect.
            filters.Add("setsar=1")
            Return String.Join(",", filters)
        End Function

    End Class

End Namespace
