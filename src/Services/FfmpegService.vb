' Runs the external ffprobe and ffmpeg executables and turns their output into model objects.
' ProbeVideoAsync reads ffprobe's JSON into a VideoSourceInfo through ParseProbeJson and its
' parsing helpers. ExtractPreviewFrameAsync pipes one frame from ffmpeg's stdout into a Bitmap.
' ConvertHeaderVideoAsync validates the options and creates a per-run temp directory. It then runs
' two encode passes through RunFfmpegWithProgressAsync, which share a pass-log prefix in that
' directory, and builds a poster from the finished WebM through RunSimpleFfmpegAsync. Every
' process launch registers a kill on cancellation and drains stdout and stderr concurrently before
' checking the exit code.
Imports System.IO
Imports System.Text
Imports System.Web.Script.Serialization
Imports WebHeaderVideoOptimizer.Models

Namespace Services
''' <summary>
''' Declares no fields, so an instance carries no state from one call to the next; per-run state
''' lives in locals and in the temp directory that ConvertHeaderVideoAsync creates.
''' </summary>
Public Class FfmpegService

#Region " ffprobeの出力JSON解析"

    ''' <summary>
    ''' Reads dimensions, codec and frame rate from the first video stream only, sets HasAudio when
    ''' any audio stream appears, and throws InvalidOperationException when no positive width,
    ''' height or duration can be derived.
    ''' </summary>
    Private Shared Function ParseProbeJson(ByVal inputPath As String, ByVal jsonText As String) As VideoSourceInfo
        Dim js As New JavaScriptSerializer()
        ' JavaScriptSerializer yields Dictionary(Of String, Object) for JSON objects, so a
        ' top-level array, scalar or null makes TryCast return Nothing and triggers the exception
        ' below.
        Dim root As Dictionary(Of String, Object) = TryCast(js.DeserializeObject(jsonText), Dictionary(Of String, Object))
        If root Is Nothing Then
            Throw New InvalidOperationException("ffprobe の出力JSONを解析できませんでした。")
        End If

        Dim info As New VideoSourceInfo With {
            .FilePath = inputPath,
            .FileSizeBytes = New FileInfo(inputPath).Length
        }

        ' The container-level duration is preferred; a missing, unparsable or non-positive value
        ' leaves DurationSec untouched so the stream-level fallback below can fill it.
        Dim format As Dictionary(Of String, Object) = TryCast(GetDictValue(root, "format"), Dictionary(Of String, Object))
        If format IsNot Nothing Then
            Dim dur As Double = ParseDoubleObj(GetDictValue(format, "duration"))
            If dur > 0 Then
                info.DurationSec = dur
            End If
        End If

        ' JSON arrays deserialize to Object(), which TryCast accepts as IEnumerable; entries that
        ' are not objects are skipped at the next TryCast.
        Dim streams As IEnumerable = TryCast(GetDictValue(root, "streams"), IEnumerable)
        Dim hasVideo As Boolean = False
        If streams IsNot Nothing Then
            For Each s As Object In streams
                Dim st As Dictionary(Of String, Object) = TryCast(s, Dictionary(Of String, Object))
                If st Is Nothing Then Continue For
                Dim codecType As String = Convert.ToString(GetDictValue(st, "codec_type"), System.Globalization.CultureInfo.InvariantCulture)
                ' The hasVideo guard means only the first video stream in array order is read;
                ' later video streams are ignored even if they are larger.
                If String.Equals(codecType, "video", StringComparison.OrdinalIgnoreCase) AndAlso Not hasVideo Then
                    hasVideo = True
                    info.Width = ParseIntObj(GetDictValue(st, "width"))
                    info.Height = ParseIntObj(GetDictValue(st, "height"))

                    ' スマートフォンなどで縦向き保存されたiPhone動画等は、コーデック内では横長(例: 1920x1080)の
                    ' 記録となっており、ディスプレイ向き(回転)のメタデータ情報によって縦長(1080x1920)になります。
                    ' ただし、ffmpegのcropフィルター等は内部の生ピクセルに対して座標を計算するため、回転メタデータを
                    ' そのまま無視して縦長で計算すると回転軸・角度がずれてしまい、白や黒の帯が残ったり被写体が削れます。
                    ' これを確実に解決するため、90度または270度回転されている映像は、解析時に幅と高さを内部の生
                    ' ピクセルに合わせて逆転（スワップ）させ、すべてのcrop計算を生ピクセル座標系で統一します。
                    Dim rotDeg As Integer = GetStreamRotationDegrees(st)
                    ' Math.Abs keeps negative angles working: -90 gives 90 Mod 180 = 90 and swaps,
                    ' 270 gives 90 and swaps, while 180 or -180 give 0 and leave the size as
                    ' stored.
                    If Math.Abs(rotDeg) Mod 180 = 90 Then
                        Dim tempW As Integer = info.Width
                        info.Width = info.Height
                        info.Height = tempW
                    End If

                    ' The codec name is recorded as a plain string; a missing key gives an empty
                    ' string through Convert.ToString on Nothing.
                    info.VideoCodec = Convert.ToString(GetDictValue(st, "codec_name"), System.Globalization.CultureInfo.InvariantCulture)
                    ' avg_frame_rate wins when above 0.1; a value such as "0/0" parses to 0 in
                    ' ParseRationalFps, so r_frame_rate is used instead.
                    Dim avgFps As Double = ParseRationalFps(Convert.ToString(GetDictValue(st, "avg_frame_rate"), System.Globalization.CultureInfo.InvariantCulture))
                    Dim rFps As Double = ParseRationalFps(Convert.ToString(GetDictValue(st, "r_frame_rate"), System.Globalization.CultureInfo.InvariantCulture))
                    info.FrameRate = If(avgFps > 0.1, avgFps, rFps)

                    ' formatのdurationが取得できていない場合のフォールバック
                    If info.DurationSec <= 0 Then
                        ' Runs only for the first video stream; if this value is also missing or
                        ' zero, the duration check at the end throws.
                        info.DurationSec = ParseDoubleObj(GetDictValue(st, "duration"))
                    End If
                ElseIf String.Equals(codecType, "audio", StringComparison.OrdinalIgnoreCase) Then
                    ' Checked for every stream regardless of order, so an audio stream listed
                    ' before the video stream still sets HasAudio.
                    info.HasAudio = True
                End If
            Next
        End If

        ' The check uses the dimensions after the rotation swap; a failed integer parse yields 0
        ' and lands here.
        If Not hasVideo OrElse info.Width <= 0 OrElse info.Height <= 0 Then
            Throw New InvalidOperationException("有効な映像ストリームが含まれていません。")
        End If
        If info.DurationSec <= 0 Then
            Throw New InvalidOperationException("動画の再生時間を取得できませんでした。")
        End If

        Return info
    End Function

    ''' <summary>
    ''' Returns the rotation from the first side_data_list entry that has a rotation key, else from
    ''' the stream's tags.rotate, else 0. The value goes through ParseDoubleObj, so "-90" and
    ''' "-90.0" both become -90 after CInt.
    ''' </summary>
    Private Shared Function GetStreamRotationDegrees(ByVal streamDict As Dictionary(Of String, Object)) As Integer
        Dim sideDataList As IEnumerable = TryCast(GetDictValue(streamDict, "side_data_list"), IEnumerable)
        ' Strings are also IEnumerable (of Char), so they are excluded explicitly rather than
        ' iterated character by character.
        If sideDataList IsNot Nothing AndAlso Not TypeOf sideDataList Is String Then
            For Each sideObj As Object In sideDataList
                Dim sideDict As Dictionary(Of String, Object) = TryCast(sideObj, Dictionary(Of String, Object))
                ' A non-dictionary entry gives a Nothing sideDict, which GetDictValue treats as a
                ' missing key, so the loop simply continues.
                Dim rotObj As Object = GetDictValue(sideDict, "rotation")
                If rotObj IsNot Nothing Then
                    Return CInt(ParseDoubleObj(rotObj))
                End If
            Next
        End If
        ' The tags lookup runs only when no side-data rotation was found; a missing tags object
        ' again flows through GetDictValue as Nothing.
        Dim tags As Dictionary(Of String, Object) = TryCast(GetDictValue(streamDict, "tags"), Dictionary(Of String, Object))
        Dim rot As Object = GetDictValue(tags, "rotate")
        If rot IsNot Nothing Then
            Return CInt(ParseDoubleObj(rot))
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Null-tolerant lookup: a Nothing dictionary, a missing key and a JSON null value all come
    ''' back as Nothing, so callers can chain lookups without separate checks.
    ''' </summary>
    Private Shared Function GetDictValue(ByVal dict As Dictionary(Of String, Object), ByVal key As String) As Object
        Dim v As Object = Nothing
        If dict IsNot Nothing AndAlso dict.TryGetValue(key, v) Then
            Return v
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Routes every JSON value through an invariant-culture string, so Integer, Decimal and
    ''' numeric-string values share one parse path. Anything unparsable or out of Integer range
    ''' returns 0, which callers treat as invalid.
    ''' </summary>
    Private Shared Function ParseIntObj(ByVal val As Object) As Integer
        If val Is Nothing Then Return 0
        Dim n As Integer = 0
        Integer.TryParse(Convert.ToString(val, System.Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, n)
        Return n
    End Function

    ''' <summary>
    ''' Invariant culture keeps '.' as the decimal separator whatever the OS locale, so a duration
    ''' string such as "12.500000" parses to 12.5 and not 12500000. Failure returns 0, which callers
    ''' treat as missing through their &gt; 0 checks.
    ''' </summary>
    Private Shared Function ParseDoubleObj(ByVal val As Object) As Double
        If val Is Nothing Then Return 0
        Dim d As Double = 0
        Double.TryParse(Convert.ToString(val, System.Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, d)
        Return d
    End Function

    ''' <summary>
    ''' "30000/1001" splits into 30000 and 1001 and returns about 29.97. A plain "25" skips the
    ''' split branch and parses directly, and "0/0" fails both paths and returns 0.
    ''' </summary>
    Private Shared Function ParseRationalFps(ByVal raw As String) As Double
        If String.IsNullOrWhiteSpace(raw) Then Return 0
        Dim parts() As String = raw.Split("/"c)
        If parts.Length = 2 Then
            Dim num As Double = 0, den As Double = 0
            If Double.TryParse(parts(0), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, num) AndAlso
               Double.TryParse(parts(1), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, den) AndAlso den > 0 Then
                Return num / den
            End If
        End If
        Dim v As Double = 0
        Double.TryParse(raw, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, v)
        Return v
    End Function

#End Region

#Region " 進捗・共通ヘルパー"

    ''' <summary>
    ''' Sends one progress message carrying a log line; does nothing when no progress sink was
    ''' supplied. ProcessedSec is left at its default here.
    ''' </summary>
    Private Shared Sub ReportLog(ByVal progress As IProgress(Of ConvertProgressInfo), ByVal logMessage As String, ByVal percent As Integer, ByVal phaseTitle As String, ByVal totalSec As Double, ByVal remaining As TimeSpan?)
        If progress Is Nothing Then Return
        progress.Report(New ConvertProgressInfo With {
            .PhaseTitle = phaseTitle,
            .OverallPercent = percent,
            .TotalOutputSec = totalSec,
            .EstimatedRemaining = remaining,
            .LogLine = logMessage
        })
    End Sub

    ''' <summary>
    ''' Used as the cancellation callback; the process can exit between the HasExited check and
    ''' Kill, which then throws, so all exceptions are swallowed rather than raised from the token's
    ''' callback.
    ''' </summary>
    Private Shared Sub SafeKillProcess(ByVal proc As Process)
        Try
            If proc IsNot Nothing AndAlso Not proc.HasExited Then
                proc.Kill()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Best-effort delete: any IO or permission error is ignored and the file may remain.
    ''' </summary>
    Private Shared Sub SafeDeleteFile(ByVal path As String)
        Try
            If Not String.IsNullOrWhiteSpace(path) AndAlso File.Exists(path) Then
                File.Delete(path)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing for a blank path, a missing file or any error, which
    ''' DeleteOutputIfWrittenByThisRun reads as "did not exist".
    ''' </summary>
    Private Shared Function TryGetLastWriteTimeUtc(ByVal path As String) As DateTime?
        Try
            If Not String.IsNullOrWhiteSpace(path) AndAlso File.Exists(path) Then
                Return File.GetLastWriteTimeUtc(path)
            End If
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Deletes only a file this run appears to have written. A file absent before the run and
    ''' present now is deleted. A file present before with an unchanged timestamp is kept, so a
    ''' user's earlier output survives a run that failed before overwriting it.
    ''' </summary>
    Private Shared Sub DeleteOutputIfWrittenByThisRun(ByVal path As String, ByVal lastWriteUtcBefore As DateTime?)
        Dim lastWriteNow As DateTime? = TryGetLastWriteTimeUtc(path)
        If Not lastWriteNow.HasValue Then Return
        If Not lastWriteUtcBefore.HasValue OrElse lastWriteNow.Value <> lastWriteUtcBefore.Value Then
            SafeDeleteFile(path)
        End If
    End Sub

    ''' <summary>
    ''' Recursive, best-effort removal of the per-run temp directory; failures are ignored.
    ''' </summary>
    Private Shared Sub SafeDeleteDirectory(ByVal dirPath As String)
        Try
            If Not String.IsNullOrWhiteSpace(dirPath) AndAlso Directory.Exists(dirPath) Then
                Directory.Delete(dirPath, True)
            End If
        Catch
        End Try
    End Sub

#End Region

#Region " ffprobeによる動画情報解析API"

    ''' <summary>ffprobeを呼び出して動画情報を取得する。</summary>
    Public Async Function ProbeVideoAsync(ByVal inputPath As String, ByVal ct As System.Threading.CancellationToken) As Task(Of VideoSourceInfo)
        ' Input readability and ffprobe presence are checked before any process starts, so these
        ' failures surface as their own exceptions rather than as a parse error.
        UserFriendlyErrorHelper.EnsureInputFileReadable(inputPath)
        If Not FfmpegLocator.IsFfprobeAvailable() Then
            Throw New FileNotFoundException("bin\ffprobe.exe が見つかりません。", FfmpegLocator.FfprobeExePath)
        End If

        ' Whatever these arguments select, the output is parsed as JSON by ParseProbeJson, which
        ' reads its format and streams sections.
        Dim args As String = FfmpegCommandBuilder.BuildProbeArgs(inputPath)
        ' Redirection requires UseShellExecute False; both pipes are decoded as UTF-8 text.
        Dim psi As New ProcessStartInfo With {
            .FileName = FfmpegLocator.FfprobeExePath,
            .Arguments = args,
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True,
            .StandardOutputEncoding = Encoding.UTF8,
            .StandardErrorEncoding = Encoding.UTF8
        }

        Using proc As New Process() With {.StartInfo = psi}
            proc.Start()
            ' The kill callback is registered only after Start, because killing needs a running
            ' process; disposing the registration removes it before the Process itself is
            ' disposed.
            Using ctReg As System.Threading.CancellationTokenRegistration = ct.Register(Sub() SafeKillProcess(proc))
                ' Both pipes are read concurrently; reading one to the end first could block
                ' forever if ffprobe fills the other pipe's buffer.
                Dim stdOutTask As Task(Of String) = proc.StandardOutput.ReadToEndAsync()
                Dim stdErrTask As Task(Of String) = proc.StandardError.ReadToEndAsync()
                Await Task.WhenAll(stdOutTask, stdErrTask).ConfigureAwait(False)
                ' Called after both pipes reach end of stream, so the exit code is available when
                ' it is read below.
                proc.WaitForExit()
                ' A kill caused by cancellation truncates stdout; throwing here keeps that partial
                ' output from reaching the parser and being reported as an analysis failure.
                ct.ThrowIfCancellationRequested()

                Dim stdOut As String = stdOutTask.Result
                Dim stdErr As String = stdErrTask.Result
                ' A zero exit with empty output is also treated as failure, and stderr text, when
                ' present, becomes the message.
                If proc.ExitCode <> 0 OrElse String.IsNullOrWhiteSpace(stdOut) Then
                    Dim msg As String = If(String.IsNullOrWhiteSpace(stdErr), "不明な解析エラー", stdErr.Trim())
                    Throw New InvalidOperationException("ffprobe による動画解析に失敗しました: " & msg)
                End If

                Return ParseProbeJson(inputPath, stdOut)
            End Using
        End Using
    End Function

#End Region

#Region " ffmpegによるプレビュー取得API"

    ''' <summary>
    ''' 指定秒数のプレビューフレームを1枚PNGで取得し Bitmap として返す。
    ''' ffmpeg パイプ出力 (pipe:1) を使用することで一時ファイル不要。
    ''' </summary>
    ''' <returns>Bitmap（不要になったら呼び出し元で Dispose すること）。失敗時は Nothing。</returns>
    Public Async Function ExtractPreviewFrameAsync(ByVal inputPath As String, ByVal timeSec As Double, ByVal ct As System.Threading.CancellationToken) As Task(Of Bitmap)
        ' Unlike ProbeVideoAsync, a missing file or missing ffmpeg returns Nothing instead of
        ' throwing, so callers must handle Nothing.
        If String.IsNullOrWhiteSpace(inputPath) OrElse Not File.Exists(inputPath) Then Return Nothing
        If Not FfmpegLocator.IsFfmpegAvailable() Then Return Nothing

        Dim args As String = FfmpegCommandBuilder.BuildPreviewFrameArgs(inputPath, timeSec)

        ' No text encodings are set because stdout is consumed as raw image bytes through
        ' BaseStream.
        Dim psi As New ProcessStartInfo With {
            .FileName = FfmpegLocator.FfmpegExePath,
            .Arguments = args,
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True
        }

        Using proc As New Process() With {.StartInfo = psi}
            proc.Start()
            Using ctReg As System.Threading.CancellationTokenRegistration = ct.Register(Sub() SafeKillProcess(proc))
                Using ms As New MemoryStream()
                    ' stdoutのバイナリをMemoryStreamに非同期コピー
                    Dim copyTask As Task = proc.StandardOutput.BaseStream.CopyToAsync(ms, 81920, ct)
                    ' stderrは並行して読み捨て（バッファ溢れによるデッドロック防止）
                    Dim logTask As Task(Of String) = proc.StandardError.ReadToEndAsync()
                    ' Waits for both the byte copy and the stderr drain, as in the probe, before
                    ' waiting for exit.
                    Await Task.WhenAll(copyTask, logTask).ConfigureAwait(False)
                    proc.WaitForExit()
                    ' Exit code is never checked; after a normal exit, an empty stream is the only
                    ' failure signal.
                    ct.ThrowIfCancellationRequested()

                    ' No bytes means ffmpeg produced no frame, for example when decoding yields
                    ' nothing at the requested time, and the method returns Nothing.
                    If ms.Length <= 0 Then Return Nothing

                    ' MemoryStreamからBitmapを生成。Cloneして MemoryStream と切り離す。
                    ms.Position = 0
                    ' GDI+ decodes the PNG from the stream; the outer Using disposes this
                    ' intermediate bitmap once it has been copied.
                    Using rawBmp As New Bitmap(ms)
                        Return New Bitmap(rawBmp)
                    End Using
                End Using
            End Using
        End Using
    End Function

#End Region

#Region " 動画変換（2passエンコード）"

    ''' <summary>
    ''' Orchestrates one full conversion: validation and output-directory setup, derived duration,
    ''' bitrate and crop values, pass 1 at 0–45%, pass 2 at 45–95%, then the poster at 96–97% and
    ''' completion at 100%. Any exception after the temp directory exists still goes through the
    ''' Finally cleanup.
    ''' </summary>
    Public Async Function ConvertHeaderVideoAsync(ByVal source As VideoSourceInfo, ByVal options As ConvertOptions, ByVal progress As IProgress(Of ConvertProgressInfo), ByVal ct As System.Threading.CancellationToken) As Task(Of ConvertResult)
        If Not FfmpegLocator.AreToolsAvailable() Then
            Throw New FileNotFoundException("bin\ffmpeg.exe または bin\ffprobe.exe が見つかりません。")
        End If

        ' A Nothing or empty message means the options are valid; any text is thrown as
        ' ArgumentException before any process or temp directory is created.
        Dim validateMsg As String = BitrateCalculator.ValidateOptions(source, options)
        If Not String.IsNullOrEmpty(validateMsg) Then
            Throw New ArgumentException(validateMsg)
        End If

        If options.Codec = VideoCodecType.Av1 AndAlso Not FfmpegLocator.IsEncoderAvailable(FfmpegLocator.Av1EncoderName) Then
            Throw New InvalidOperationException(FfmpegLocator.BuildMissingAv1EncoderMessage())
        End If

        UserFriendlyErrorHelper.EnsureInputFileReadable(source.FilePath)
        UserFriendlyErrorHelper.EnsureOutputWritable(options.OutputWebmPath, options.OutputPosterWebpPath)

        ' Only the WebM's directory is created here; GetDirectoryName returns an empty string for
        ' a bare file name, in which case nothing is created.
        Dim outDir As String = Path.GetDirectoryName(options.OutputWebmPath)
        If Not String.IsNullOrEmpty(outDir) AndAlso Not Directory.Exists(outDir) Then
            Directory.CreateDirectory(outDir)
        End If

        ' The output duration drives the percent mapping in both passes; videoKbps and cropLayout
        ' are used here only for the result and the HTML, since the command builder receives
        ' source and options directly.
        Dim outputDuration As Double = BitrateCalculator.CalculateOutputDurationSec(source.DurationSec, options)
        Dim includeAudio As Boolean = Not options.RemoveAudio AndAlso source.HasAudio
        Dim videoKbps As Integer = BitrateCalculator.CalculateVideoKbps(options.TargetSizeMb, outputDuration, includeAudio)
        Dim cropLayout As CropScaleLayout = BitrateCalculator.CalculateCropAndScale(source.Width, source.Height, options.CropPreset, options.VerticalOffsetPercent)

        ' A GUID in "N" format (32 hex digits, no dashes) gives each run its own directory, so
        ' concurrent conversions never share pass-log files. The same directory is ffmpeg's
        ' working directory.
        Dim tempDir As String = Path.Combine(Path.GetTempPath(), "HeaderVideoOpt_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(tempDir)
        ' Both passes get the same prefix, so pass 2 reads the statistics that pass 1 wrote there.
        Dim passLogPrefix As String = Path.Combine(tempDir, "ffmpeg2pass")

        ' Timestamps are captured before any ffmpeg run so the Finally block can tell pre-existing
        ' outputs from ones this run wrote.
        Dim webmLastWriteUtcBefore As DateTime? = TryGetLastWriteTimeUtc(options.OutputWebmPath)
        Dim posterLastWriteUtcBefore As DateTime? = TryGetLastWriteTimeUtc(options.OutputPosterWebpPath)

        ' One stopwatch spans both passes, so remaining-time estimates compare total elapsed time
        ' with the overall ratio rather than with the current pass alone.
        Dim overallWatch As Stopwatch = Stopwatch.StartNew()
        Dim conversionSucceeded As Boolean = False

        Try
            Dim pass1Args As String = FfmpegCommandBuilder.BuildEncodePassArgs(source, options, 1, passLogPrefix)
            ReportLog(progress, "=== 1回目の変換（映像の解析）を開始します ===", 0, "1回目の変換（映像の解析）を準備中...", outputDuration, Nothing)
            ReportLog(progress, "ffmpeg " & pass1Args, 1, "1回目の変換（映像の解析）中...", outputDuration, Nothing)
            ' Pass 1 maps its progress onto 0–45%; awaiting it fully before building pass 2 keeps
            ' the required order, because pass 2 needs the completed log.
            Await RunFfmpegWithProgressAsync(pass1Args, tempDir, outputDuration, 0, 45, "1回目の変換（映像の解析）中...", overallWatch, progress, ct).ConfigureAwait(False)
            ct.ThrowIfCancellationRequested()

            Dim pass2Args As String = FfmpegCommandBuilder.BuildEncodePassArgs(source, options, 2, passLogPrefix)
            ReportLog(progress, "=== 2回目の変換（目標容量に合わせた書き出し）を開始します ===", 45, "2回目の変換（書き出し）を準備中...", outputDuration, Nothing)
            ReportLog(progress, "ffmpeg " & pass2Args, 46, "2回目の変換（書き出し）中...", outputDuration, Nothing)
            ' Base 45 plus span 50 puts pass 2 at 45–95%; halfway through gives 45 + 25 = 70%.
            Await RunFfmpegWithProgressAsync(pass2Args, tempDir, outputDuration, 45, 50, "2回目の変換（書き出し）中...", overallWatch, progress, ct).ConfigureAwait(False)
            ct.ThrowIfCancellationRequested()

            Dim posterPath As String = options.OutputPosterWebpPath
            ' The poster is taken from the encoded WebM rather than the source, so it must run
            ' after pass 2 has finished writing.
            Dim posterArgs As String = FfmpegCommandBuilder.BuildPosterWebpArgs(options.OutputWebmPath, posterPath)
            ReportLog(progress, "=== [仕上げ] 先頭フレームの軽量ポスター画像 (.webp) を生成しています ===", 96, "ポスター画像 (.webp) 生成中...", outputDuration, TimeSpan.FromSeconds(1))
            ReportLog(progress, "ffmpeg " & posterArgs, 97, "ポスター画像 (.webp) 生成中...", outputDuration, TimeSpan.FromSeconds(1))
            Await RunSimpleFfmpegAsync(posterArgs, tempDir, ct).ConfigureAwait(False)

            ' A missing file reports 0 bytes instead of throwing, so the result can still be
            ' built.
            Dim webmSize As Long = 0, posterSize As Long = 0
            Dim webmInfo As New FileInfo(options.OutputWebmPath)
            Dim posterInfo As New FileInfo(posterPath)
            If webmInfo.Exists Then webmSize = webmInfo.Length
            If posterInfo.Exists Then posterSize = posterInfo.Length

            ' The HTML uses the crop layout's output size, the same values stored in the result.
            Dim htmlCode As String = HtmlSnippetGenerator.GenerateHeaderVideoHtml(options.OutputWebmPath, posterPath, cropLayout.OutputWidth, cropLayout.OutputHeight)

            Dim result As New ConvertResult With {
                .OutputWebmPath = options.OutputWebmPath,
                .OutputPosterWebpPath = posterPath,
                .SourceSizeBytes = source.FileSizeBytes,
                .OutputWebmBytes = webmSize,
                .OutputPosterBytes = posterSize,
                .TargetSizeMb = options.TargetSizeMb,
                .OutputDurationSec = outputDuration,
                .AppliedVideoKbps = videoKbps,
                .OutputWidth = cropLayout.OutputWidth,
                .OutputHeight = cropLayout.OutputHeight,
                .HtmlCode = htmlCode
            }
            ' Set only after every stage succeeded and the result exists; any earlier exception or
            ' cancellation leaves it False so Finally removes partial outputs.
            conversionSucceeded = True
            ReportLog(progress, "=== 完了: " & result.ComparisonSummaryText & " ===", 100, "最適化書き出し完了！", outputDuration, TimeSpan.Zero)
            Return result
        Finally
            If Not conversionSucceeded Then
                DeleteOutputIfWrittenByThisRun(options.OutputWebmPath, webmLastWriteUtcBefore)
                DeleteOutputIfWrittenByThisRun(options.OutputPosterWebpPath, posterLastWriteUtcBefore)
            End If
            ' Runs on success, failure and cancellation alike, removing pass logs along with the
            ' directory.
            SafeDeleteDirectory(tempDir)
        End Try
    End Function

    ''' <summary>
    ''' ffmpegを実行し標準出力の -progress 行を読み取りながら進捗をレポートする。
    ''' -progress の形式: out_time_us=NNNNNN パターンを解析する。
    ''' </summary>
    Private Async Function RunFfmpegWithProgressAsync(
        ByVal arguments As String,
        ByVal workingDir As String,
        ByVal outputDurationSec As Double,
        ByVal basePercent As Double,
        ByVal spanPercent As Double,
        ByVal phaseLabel As String,
        ByVal overallWatch As Stopwatch,
        ByVal progress As IProgress(Of ConvertProgressInfo),
        ByVal ct As System.Threading.CancellationToken) As Task

        ' The working directory is the per-run temp directory, where both passes share their
        ' pass-log files.
        Dim psi As New ProcessStartInfo With {
            .FileName = FfmpegLocator.FfmpegExePath,
            .Arguments = arguments,
            .WorkingDirectory = workingDir,
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True,
            .StandardOutputEncoding = Encoding.UTF8,
            .StandardErrorEncoding = Encoding.UTF8
        }

        ' Keeps the most recent stderr lines for the error message; both the stderr reader and the
        ' exit-code check touch it, so every access is under SyncLock.
        Dim errBuffer As New List(Of String)()
        ' Written by the stdout reader and read by the stderr reader so log lines carry the latest
        ' percent; it starts at the phase's base percent so early log lines do not show 0.
        Dim lastEmittedPercent As Integer = CInt(basePercent)

        Using proc As New Process() With {.StartInfo = psi}
            proc.Start()
            ' CT発火時に進行中のffmpegを強制kill（キャンセルボタン制御）
            Using ctReg As System.Threading.CancellationTokenRegistration = ct.Register(Sub() SafeKillProcess(proc))

                ' 標準出力側: -progress の進捗行から残り時間を推定する
                Dim stdOutTask As Task = Task.Run(Async Function() As Task
                                                       Dim processedSec As Double = 0.0
                                                       Dim line As String
                                                       Do
                                                           line = Await proc.StandardOutput.ReadLineAsync().ConfigureAwait(False)
                                                           If line Is Nothing Then Exit Do
                                                           ' -progress output is key=value lines; lines with no
                                                           ' '=' or a leading '=' are skipped.
                                                           Dim eq As Integer = line.IndexOf("="c)
                                                           If eq <= 0 Then Continue Do
                                                           Dim key As String = line.Substring(0, eq).Trim()
                                                           Dim val As String = line.Substring(eq + 1).Trim()
                                                           If String.Equals(key, "out_time_us", StringComparison.OrdinalIgnoreCase) OrElse
                                                              String.Equals(key, "out_time_ms", StringComparison.OrdinalIgnoreCase) Then
                                                               Dim tUsVal As Long = 0
                                                               ' Non-numeric or negative values leave processedSec
                                                               ' at its previous value, so one bad line does not
                                                               ' reset progress.
                                                               If Long.TryParse(val, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, tUsVal) AndAlso tUsVal >= 0 Then
                                                                   ' どちらのキーもマイクロ秒として扱う
                                                                   processedSec = tUsVal / 1000000.0
                                                               End If
                                                           ElseIf String.Equals(key, "out_time", StringComparison.OrdinalIgnoreCase) Then
                                                               Dim ts As TimeSpan = TimeSpan.Zero
                                                               ' An "HH:MM:SS.ffffff" value such as
                                                               ' "00:01:30.500000" parses to 90.5 seconds.
                                                               If TimeSpan.TryParse(val, System.Globalization.CultureInfo.InvariantCulture, ts) AndAlso ts.TotalSeconds >= 0 Then
                                                                   processedSec = ts.TotalSeconds
                                                               End If
                                                           ElseIf String.Equals(key, "progress", StringComparison.OrdinalIgnoreCase) Then
                                                               ' The "progress" key closes each block of ffmpeg's
                                                               ' -progress output, so a report is sent once per
                                                               ' block using the last time seen; a duration of 0.05
                                                               ' s or less gives ratio 0 instead of dividing by
                                                               ' near zero.
                                                               Dim phaseRatio As Double = If(outputDurationSec > 0.05, Math.Max(0.0, Math.Min(1.0, processedSec / outputDurationSec)), 0.0)
                                                               If String.Equals(val, "end", StringComparison.OrdinalIgnoreCase) Then phaseRatio = 1.0

                                                               ' With base 0, span 45 and 30 of 60 s done, the
                                                               ' phase ratio is 0.5, so the overall ratio is 0.225
                                                               ' and the reported percent is 22.
                                                               Dim overallRatio As Double = (basePercent + (spanPercent * phaseRatio)) / 100.0
                                                               ' Capped at 99 so that 100% is only reported by
                                                               ' ConvertHeaderVideoAsync once the poster and result
                                                               ' are done.
                                                               Dim percent As Integer = Math.Max(0, Math.Min(99, CInt(overallRatio * 100.0)))
                                                               lastEmittedPercent = percent
                                                               Dim remainTime As TimeSpan? = Nothing
                                                               ' The estimate extrapolates linearly: 20 s elapsed
                                                               ' at ratio 0.25 gives an 80 s total and 60 s
                                                               ' remaining. It is withheld below 3% or 0.8 s, where
                                                               ' tiny ratios would extrapolate wildly.
                                                               If overallRatio >= 0.03 Then
                                                                   If overallWatch.Elapsed.TotalSeconds >= 0.8 Then
                                                                       Dim overallTotalEstimateSec As Double = overallWatch.Elapsed.TotalSeconds / overallRatio
                                                                       Dim remainingSecs As Double = Math.Max(0.0, overallTotalEstimateSec - overallWatch.Elapsed.TotalSeconds)
                                                                       remainTime = TimeSpan.FromSeconds(remainingSecs)
                                                                   End If
                                                               End If
                                                               If progress IsNot Nothing Then
                                                                   progress.Report(New ConvertProgressInfo() With {
                                                                       .PhaseTitle = phaseLabel,
                                                                       .OverallPercent = percent,
                                                                       .ProcessedSec = Math.Min(outputDurationSec, processedSec),
                                                                       .TotalOutputSec = outputDurationSec,
                                                                       .EstimatedRemaining = remainTime,
                                                                       .LogLine = String.Empty
                                                                   })
                                                               End If
                                                           End If
                                                       Loop
                                                   End Function)

                ' 標準エラー側: エラーログを収集
                Dim stdErrTask As Task = Task.Run(Async Function() As Task
                                                       ' Forwards each trimmed, non-empty stderr line as a
                                                       ' log line and keeps it for error reporting.
                                                       Dim rawLine As String
                                                       Dim eLine As String
                                                       Do
                                                           rawLine = Await proc.StandardError.ReadLineAsync().ConfigureAwait(False)
                                                           If rawLine Is Nothing Then Exit Do
                                                           eLine = rawLine.Trim()
                                                           If eLine.Length <= 0 Then Continue Do
                                                           SyncLock errBuffer
                                                               errBuffer.Add(eLine)
                                                               ' Caps the buffer at 40 lines by dropping the oldest
                                                               ' first.
                                                               If errBuffer.Count > 40 Then errBuffer.RemoveAt(0)
                                                           End SyncLock
                                                           If progress IsNot Nothing Then
                                                               progress.Report(New ConvertProgressInfo() With {
                                                                   .PhaseTitle = phaseLabel,
                                                                   .OverallPercent = lastEmittedPercent,
                                                                   .TotalOutputSec = outputDurationSec,
                                                                   .LogLine = eLine
                                                               })
                                                           End If
                                                       Loop
                                                   End Function)

                ' Both readers end when ffmpeg closes its pipes, so waiting for them also drains
                ' the output that could otherwise block the process.
                Await Task.WhenAll(stdOutTask, stdErrTask).ConfigureAwait(False)
                proc.WaitForExit()
                ' Checked before the exit code so a process killed by cancellation raises
                ' OperationCanceledException rather than a phase error.
                ct.ThrowIfCancellationRequested()

                If proc.ExitCode <> 0 Then
                    Dim tail As String
                    SyncLock errBuffer
                        ' Uses up to the last 6 stored lines; with no stderr at all, the exit code
                        ' alone becomes the message.
                        Dim tailCount As Integer = Math.Min(6, errBuffer.Count)
                        tail = If(tailCount > 0,
                                  String.Join(Environment.NewLine, errBuffer.Skip(errBuffer.Count - tailCount)),
                                  "終了コード: " & proc.ExitCode.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    End SyncLock
                    Throw New InvalidOperationException(phaseLabel & " にエラーが発生しました:" & Environment.NewLine & tail)
                End If
            End Using
        End Using
    End Function

    ''' <summary>出力ログを特に出さない短時間ffmpegの実行。</summary>
    Private Async Function RunSimpleFfmpegAsync(
        ByVal arguments As String,
        ByVal workingDir As String,
        ByVal ct As System.Threading.CancellationToken) As Task

        ' Same launch, drain and cancel pattern as the progress runner, but output is only used
        ' for the error text. That text names the poster image, which matches its only caller.
        Dim psi As New ProcessStartInfo With {
            .FileName = FfmpegLocator.FfmpegExePath,
            .Arguments = arguments,
            .WorkingDirectory = workingDir,
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True,
            .StandardOutputEncoding = Encoding.UTF8,
            .StandardErrorEncoding = Encoding.UTF8
        }

        Using proc As New Process() With {.StartInfo = psi}
            proc.Start()
            Using ctReg As System.Threading.CancellationTokenRegistration = ct.Register(Sub() SafeKillProcess(proc))
                Dim stdOutTask As Task(Of String) = proc.StandardOutput.ReadToEndAsync()
                Dim stdErrTask As Task(Of String) = proc.StandardError.ReadToEndAsync()
                Await Task.WhenAll(stdOutTask, stdErrTask).ConfigureAwait(False)
                proc.WaitForExit()
                ' Cancellation is checked before the exit code here too, so a killed process is
                ' reported as cancellation.
                ct.ThrowIfCancellationRequested()

                If proc.ExitCode <> 0 Then
                    ' Safe to read Result here because the task has already completed through the
                    ' WhenAll above.
                    Dim errText As String = stdErrTask.Result
                    Throw New InvalidOperationException("ポスター画像 (.webp) の生成に失敗しました: " & If(String.IsNullOrWhiteSpace(errText), "終了コード " & proc.ExitCode.ToString(System.Globalization.CultureInfo.InvariantCulture), errText.Trim()))
                End If
            End Using
        End Using
    End Function

#End Region

End Class
End Namespace
