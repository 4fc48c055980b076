' Turns a target file size and a source clip into encoder settings, and checks the user's options
' before encoding. The duration helpers build on each other. The trimmed clip length sets the
' effective loop crossfade, and clip minus crossfade gives the output length. That length divides
' the size budget into a total kbps, which is then split between Opus audio and video. The crop
' and scale layout is worked out separately from the frame size, preset and vertical offset.
' ValidateOptions returns an empty string on success or else the first Japanese error message, and
' it hands the path checks to ValidateOutputWebmPath.
Imports WebHeaderVideoOptimizer.Models

Namespace Services

    ''' <summary>
    ''' 目標サイズと動画長から符号化ビットレートを算出するユーティリティ。
    ''' </summary>
    Public NotInheritable Class BitrateCalculator

        ''' <summary>
        ''' Top audio rate, returned by CalculateAudioKbps once the total exceeds 300 kbps.
        ''' </summary>
        Public Const DefaultOpusAudioKbps As Integer = 64
        ''' <summary>
        ''' Floor applied both to the total rate and to the video share, so a tiny budget over a
        ''' long clip can yield a file larger than requested.
        ''' </summary>
        Public Const MinimumVideoKbps As Integer = 40

        Private Sub New()
        End Sub

        ''' <summary>
        ''' トリミング後の「1周期の長さ」（秒）。
        ''' ループ動画は周期データのみ保持するため、この長さを 1 周期とみなす。
        ''' </summary>
        Public Shared Function CalculateClipDurationSec(sourceDurationSec As Double, options As ConvertOptions) As Double
            ' A non-positive source length yields 0, which CalculateOutputDurationSec passes
            ' through as 0.
            If sourceDurationSec <= 0.0 Then
                Return 0.0
            End If
            If options Is Nothing Then
                Return sourceDurationSec
            End If

            Dim trimStart = Math.Max(0.0, options.TrimStartSec)
            ' A TrimEndSec of 0 or less means "to the end", and an end past the source is clamped
            ' to the source length.
            Dim trimEnd = If(options.TrimEndSec > 0.0, Math.Min(sourceDurationSec, options.TrimEndSec), sourceDurationSec)
            ' An end at or before the start is ignored rather than rejected: source 10, start 5,
            ' end 3 gives 10 − 5 = 5.
            If trimEnd <= trimStart Then
                trimEnd = sourceDurationSec
            End If
            ' The 0.1 s floor keeps the result positive even when the start lies beyond the source
            ' end.
            Return Math.Max(0.1, trimEnd - trimStart)
        End Function

        ''' <summary>
        ''' 実際に適用するクロスフェード秒数（0〜 clip 長さの 40%）。
        ''' </summary>
        Public Shared Function GetEffectiveCrossfadeSec(clipDurationSec As Double, requestedCrossfadeSec As Double) As Double
            ' Requests of 0.04 s or less, and clips under half a second, turn the crossfade off.
            If requestedCrossfadeSec <= 0.04 OrElse clipDurationSec < 0.5 Then
                Return 0.0
            End If
            Dim capped = Math.Max(0.0, Math.Min(1.2, requestedCrossfadeSec))
            ' The limit is 40% of the clip, truncated to tenths: a 2.3 s clip gives floor(9.2)/10
            ' = 0.9, so a 1.0 s request becomes 0.9.
            Dim maxAllowed = Math.Floor(clipDurationSec * 0.4 * 10.0) / 10.0
            If maxAllowed < 0.1 Then
                Return 0.0
            End If
            Return Math.Round(Math.Min(capped, maxAllowed), 2)
        End Function

        ''' <summary>
        ''' クロスフェード後の最終出力長（秒）。
        ''' </summary>
        Public Shared Function CalculateOutputDurationSec(sourceDurationSec As Double, options As ConvertOptions) As Double
            Dim clipDur = CalculateClipDurationSec(sourceDurationSec, options)
            If clipDur <= 0.0 Then
                Return 0.0
            End If
            Dim xf = If(options IsNot Nothing, GetEffectiveCrossfadeSec(clipDur, options.LoopCrossfadeSec), 0.0)
            ' Example: an 8 s clip with 1.0 s requested has a limit of 3.2, so 1.0 stays and the
            ' output runs 7.0 s, because the crossfaded head overlaps the tail.
            Return Math.Max(0.1, clipDur - xf)
        End Function

        ''' <summary>
        ''' 総ターゲットビットレート (kbps) を計算する（音声込み）。
        ''' </summary>
        Public Shared Function CalculateTargetKbps(targetMb As Double, outputDurationSec As Double) As Integer
            If targetMb <= 0.0 OrElse outputDurationSec <= 0.05 Then
                Return 0
            End If
            ' Megabytes × 8192 gives kilobits, 0.96 holds back 4% of the budget, and the result is
            ' floored: 5 MB over 7 s gives 39321.6 / 7, which becomes 5617 kbps.
            Dim kbps = CInt(Math.Floor(targetMb * 8192.0 * 0.96 / outputDurationSec))
            Return Math.Max(MinimumVideoKbps, kbps)
        End Function

        ''' <summary>
        ''' 合計ターゲットビットレートから動画ビットレート (kbps) を求める。
        ''' </summary>
        Public Shared Function CalculateVideoKbps(targetMb As Double, outputDurationSec As Double, includeAudio As Boolean) As Integer
            Dim totalKbps = CalculateTargetKbps(targetMb, outputDurationSec)
            If totalKbps <= 0 Then
                Return 0
            End If
            If Not includeAudio Then
                Return totalKbps
            End If
            ' Audio is taken from the total, so a 5617 total leaves 5617 − 64 = 5553 for video,
            ' and a 150 total leaves 150 − 32 = 118.
            Dim audioKbps = CalculateAudioKbps(totalKbps)
            Return Math.Max(MinimumVideoKbps, totalKbps - audioKbps)
        End Function

        ''' <summary>
        ''' 合計ターゲットビットレートから Opus 音声ビットレートを算出する。
        ''' </summary>
        Public Shared Function CalculateAudioKbps(totalTargetKbps As Integer) As Integer
            ' Tiers are based on the total rate including audio: up to 160 gives 32, up to 300
            ' gives 48, and anything above gives 64.
            If totalTargetKbps <= 160 Then
                Return 32
            End If
            If totalTargetKbps <= 300 Then
                Return 48
            End If
            Return DefaultOpusAudioKbps
        End Function

        ''' <summary>
        ''' プリセットとオフセットから crop / scale レイアウトを算出する。
        ''' </summary>
        Public Shared Function CalculateCropAndScale(srcWidth As Integer, srcHeight As Integer, preset As CropPresetType, verticalOffsetPercent As Integer) As CropScaleLayout
            ' Dimensions are forced to be even and at least 2, which drops an odd last row or
            ' column.
            Dim srcW = MakeEven(Math.Max(2, srcWidth))
            Dim srcH = MakeEven(Math.Max(2, srcHeight))

            ' Original keeps the whole frame and reports a crop only when even rounding shaved off
            ' a pixel.
            If preset = CropPresetType.Original Then
                Return New CropScaleLayout() With {
                    .CropX = 0, .CropY = 0, .CropWidth = srcW, .CropHeight = srcH,
                    .OutputWidth = srcW, .OutputHeight = srcH,
                    .RequiresCrop = (srcW <> srcWidth) OrElse (srcH <> srcHeight),
                    .RequiresScale = False
                }
            End If

            Dim targetAspect As Double = 16.0 / 9.0
            ' These stay 0 for the aspect-only presets, so there the crop size is the output size
            ' and nothing is scaled.
            Dim fixedOutputW As Integer = 0
            Dim fixedOutputH As Integer = 0

            Select Case preset
                Case CropPresetType.Fixed1920x600
                    targetAspect = 1920.0 / 600.0
                    fixedOutputW = 1920
                    fixedOutputH = 600
                Case CropPresetType.Fixed1280x480
                    targetAspect = 1280.0 / 480.0
                    fixedOutputW = 1280
                    fixedOutputH = 480
                Case CropPresetType.Aspect16x9
                    targetAspect = 16.0 / 9.0
                Case CropPresetType.Aspect21x9
                    targetAspect = 21.0 / 9.0
                Case Else
                    targetAspect = 16.0 / 9.0
            End Select

            ' Uses the raw dimensions, not the evened ones, to decide which side to cut.
            Dim sourceAspect = srcWidth / srcHeight
            ' The 0–100 percent becomes a 0–1 fraction: 0 places the crop at the top and 100 at
            ' the bottom.
            Dim vOffset = Math.Max(0.0, Math.Min(1.0, verticalOffsetPercent / 100.0))

            Dim cropW As Integer
            Dim cropH As Integer
            Dim cropX As Integer
            Dim cropY As Integer

            ' A source narrower than the target keeps its full width and loses height, placed by
            ' the offset: 1920x1080 to 1920x600 gives height 600, yMax 480, and offset 50 gives
            ' cropY 240.
            If sourceAspect < targetAspect Then
                cropW = srcW
                cropH = Math.Min(srcH, MakeEven(CInt(cropW / targetAspect)))
                cropX = 0
                Dim yMax = Math.Max(0, srcHeight - cropH)
                cropY = Math.Max(0, Math.Min(yMax, CInt(yMax * vOffset)))
            Else
                ' A source as wide as the target or wider keeps its full height and is cut to a
                ' centred width, and the vertical offset has no effect: 2560x1080 at 16:9 gives
                ' width 1920 and cropX 320.
                cropH = srcH
                cropW = Math.Min(srcW, MakeEven(CInt(cropH * targetAspect)))
                cropX = Math.Max(0, (srcWidth - cropW) \ 2)
                cropY = 0
            End If

            ' Fixed presets scale the crop to their exact size: a 3840x2160 source crops to
            ' 3840x1200 and scales to 1920x600.
            Dim outW = If(fixedOutputW > 0, fixedOutputW, cropW)
            Dim outH = If(fixedOutputH > 0, fixedOutputH, cropH)

            Return New CropScaleLayout() With {
                .CropX = cropX, .CropY = cropY, .CropWidth = cropW, .CropHeight = cropH,
                .OutputWidth = outW, .OutputHeight = outH,
                .RequiresCrop = (cropW <> srcWidth) OrElse (cropH <> srcHeight) OrElse cropX <> 0 OrElse cropY <> 0,
                .RequiresScale = (outW <> cropW) OrElse (outH <> cropH)
            }
        End Function

        ''' <summary>
        ''' 検証: 入出力・ビットレート・長さ等の妥当性を評価する。
        ''' </summary>
        Public Shared Function ValidateOptions(source As VideoSourceInfo, options As ConvertOptions) As String
            ' Checks run in order and the first failure wins; an empty string means every check
            ' passed.
            If source Is Nothing OrElse String.IsNullOrWhiteSpace(source.FilePath) Then
                Return "元動画ファイルが読み込まれていません。"
            End If
            If options Is Nothing Then
                Return "変換設定が初期化されていません。"
            End If
            If String.IsNullOrWhiteSpace(options.OutputWebmPath) Then
                Return "出力先の保存ファイルパスを指定してください。"
            End If

            Dim pathError = ValidateOutputWebmPath(options.OutputWebmPath)
            If Not String.IsNullOrEmpty(pathError) Then
                Return pathError
            End If

            ' Paths are compared after full-path normalization and without regard to case, so
            ' neither the output webm nor the poster can point at the input.
            Dim normalizedInput = IO.Path.GetFullPath(source.FilePath)
            If String.Equals(normalizedInput, IO.Path.GetFullPath(options.OutputWebmPath), StringComparison.OrdinalIgnoreCase) _
               OrElse String.Equals(normalizedInput, IO.Path.GetFullPath(options.OutputPosterWebpPath), StringComparison.OrdinalIgnoreCase) Then
                Return "入力ファイルと同じファイルパスへ直接上書きすることはできません。別名を指定してください。"
            End If

            If options.TargetSizeMb < 0.1 OrElse options.TargetSizeMb > 500.0 Then
                Return "目標ファイル容量は 0.1 MB 〜 500 MB の範囲で指定してください。"
            End If

            ' Measured apart from CalculateClipDurationSec: an end before the start gives a
            ' negative length and is rejected here, instead of falling back to the full source.
            Dim effectiveEnd = If(options.TrimEndSec > 0.0, Math.Min(options.TrimEndSec, source.DurationSec), source.DurationSec)
            Dim clipLen = effectiveEnd - Math.Max(0.0, options.TrimStartSec)
            If clipLen < 0.5 Then
                Return "トリミング範囲（終了秒 − 開始秒）は 0.5 秒以上確保してください。"
            End If

            Dim clipDur = CalculateClipDurationSec(source.DurationSec, options)
            ' Requires a trimmed length of 2.5× the requested, uncapped crossfade; for example, a
            ' 1.0 s crossfade needs 2.5 s.
            If options.LoopCrossfadeSec > 0.04 AndAlso clipDur < options.LoopCrossfadeSec * 2.5 Then
                Return String.Format(System.Globalization.CultureInfo.InvariantCulture,
                    "ループ継ぎ目のなめらか接続（{0:F1}秒）を使うには、トリミング後の長さが {1:F1} 秒以上必要です。なめらか接続の秒数を短くするか、トリミング範囲を広げてください。",
                    options.LoopCrossfadeSec, options.LoopCrossfadeSec * 2.5)
            End If

            Return String.Empty
        End Function

        Private Shared Function ValidateOutputWebmPath(outputPath As String) As String
            If outputPath.IndexOfAny(IO.Path.GetInvalidPathChars()) >= 0 Then
                Return "保存先のファイルパスに使用できない文字（"" < > | * ? : など）が含まれているか、パスの形式が正しくありません。［参照...］ボタンから保存先を選び直してください。"
            End If

            ' Only drive-rooted or UNC paths pass (or "/"-rooted ones where "/" is the platform's
            ' directory separator), since GetFullPath would resolve a relative path against the
            ' process's current directory.
            Dim isDriveRooted = (outputPath.Length >= 3) _
                AndAlso Char.IsLetter(outputPath(0)) _
                AndAlso outputPath(1) = ":"c _
                AndAlso (outputPath(2) = "\"c OrElse outputPath(2) = "/"c)
            Dim isUncRooted = outputPath.StartsWith("\\", StringComparison.Ordinal)
            Dim isSlashRooted = IO.Path.DirectorySeparatorChar = "/"c AndAlso outputPath.StartsWith("/", StringComparison.Ordinal)
            If Not isDriveRooted AndAlso Not isUncRooted AndAlso Not isSlashRooted Then
                Return "保存先はドライブ名から始まるフルパス（例：C:\Users\…\header.webm）で指定してください。［参照...］ボタンから選ぶこともできます。"
            End If

            Dim fileName As String
            Try
                ' Each exception GetFullPath can raise for a malformed or over-long path is mapped
                ' to a message instead of escaping.
                fileName = IO.Path.GetFileName(IO.Path.GetFullPath(outputPath))
            Catch ex As IO.PathTooLongException
                Return "保存先のフォルダ階層またはファイル名が長すぎます。より浅いフォルダや短いファイル名を指定してください。"
            Catch ex As ArgumentException
                Return "保存先のファイルパスに使用できない文字（"" < > | * ? : など）が含まれているか、パスの形式が正しくありません。［参照...］ボタンから保存先を選び直してください。"
            Catch ex As NotSupportedException
                Return "保存先のファイルパスに使用できない文字（"" < > | * ? : など）が含まれているか、パスの形式が正しくありません。［参照...］ボタンから保存先を選び直してください。"
            End Try

            ' A path ending in a separator, such as C:\out\, leaves no file name and is rejected.
            If String.IsNullOrEmpty(fileName) OrElse fileName.IndexOfAny(IO.Path.GetInvalidFileNameChars()) >= 0 Then
                Return "保存先のファイルパスに使用できない文字（"" < > | * ? : など）が含まれているか、パスの形式が正しくありません。［参照...］ボタンから保存先を選び直してください。"
            End If

            ' The extension comparison ignores case, so .WEBM passes.
            If Not String.Equals(IO.Path.GetExtension(fileName), ".webm", StringComparison.OrdinalIgnoreCase) Then
                Return "保存先のファイル名は拡張子「.webm」で指定してください（同じ名前の .webp ポスター画像も同時に作成されます）。"
            End If

            Return String.Empty
        End Function

        Private Shared Function MakeEven(value As Integer) As Integer
            ' Values of 2 or less, including zero and negatives, become 2, and larger odd values
            ' step down: 1081 becomes 1080.
            If value <= 2 Then
                Return 2
            End If
            Return value - (value Mod 2)
        End Function

    End Class

End Namespace
