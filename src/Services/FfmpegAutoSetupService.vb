' Downloads a packaged engine archive and its published SHA-256 checksum over HTTPS into a per-run
' temp folder, verifies the archive hash, then copies ffmpeg.exe and ffprobe.exe out of the
' archive into the bin folder supplied by FfmpegLocator. SetupEngineAsync drives the sequence and
' maps progress onto 0–100: 2 while connecting, 5–80 during the archive download, 80 for
' verification, 82–94 for extraction and 100 when done. Each download uses HttpWebRequest with
' three guards: a race against a response timeout, a watchdog on every read, and cancellation.
' Each of these ends a blocked wait by aborting the request from another thread. Failures inside
' the main sequence reach the caller as InvalidOperationException with a Japanese message,
' cancellation stays OperationCanceledException, and the temp folder is deleted on the way out.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Threading.Tasks

Namespace Services
    ''' <summary>
    ''' 動画変換エンジン（FFmpeg / FFprobe）を公式配布元からダウンロードし、
    ''' 配布元の SHA-256 と照合してから「bin」フォルダへ配置します。
    ''' 作業は一時フォルダで行い、終了時に一時フォルダを削除します。
    ''' </summary>
    Public NotInheritable Class FfmpegAutoSetupService

        ''' <summary>
        ''' This single address is the source of the archive and, with ".sha256" appended, of its
        ''' checksum. Its host is also the only host a response may end up on after redirects.
        ''' </summary>
        Public Const OfficialBuildZipUrl As String = "https://www.gyan.dev/ffmpeg/builds/ffmpeg-release-essentials.zip"
        ''' <summary>
        ''' Upper bound on the archive size. It is checked against Content-Length before reading and
        ''' against the running byte count during the read loop, which also covers responses with no
        ''' declared length.
        ''' </summary>
        Private Const MaxDownloadBytes As Long = 1073741824L
        ''' <summary>
        ''' ValidatePackageHash compares the whole trimmed checksum file with the digest, so this
        ''' small cap is enough.
        ''' </summary>
        Private Const MaxChecksumBytes As Long = 1024L
        ''' <summary>
        ''' Per-executable cap, checked against the entry's declared length and again against the
        ''' bytes actually written.
        ''' </summary>
        Private Const MaxEngineFileBytes As Long = 536870912L
        ''' <summary>
        ''' IsDiskFull looks for this HResult, and the one below, anywhere in an exception's inner
        ''' chain.
        ''' </summary>
        Private Const HResultDiskFull As Integer = &H80070070
        Private Const HResultHandleDiskFull As Integer = &H80070027

        ''' <summary>
        ''' Used both for stream errors in the middle of a read and when the received byte count
        ''' disagrees with Content-Length.
        ''' </summary>
        Private Const ConnectionLostMessage As String =
            "ダウンロード中に通信が途切れました。" & vbCrLf &
            "インターネット接続を確認してから、もう一度お試しください。"

        ''' <summary>
        ''' Shared by every size-cap violation in both the download and the extraction.
        ''' </summary>
        Private Const UnexpectedPackageMessage As String =
            "ダウンロードしたファイルの大きさが想定と大きく異なるため、中止しました。" & vbCrLf &
            "時間をおいて、もう一度お試しください。"

        ' サーバーの応答開始を待つ上限（ミリ秒）。
        Private Const ResponseTimeoutMs As Integer = 30000

        ' ダウンロード中に受信が止まったとみなす上限（ミリ秒）。
        Private Const StallTimeoutMs As Integer = 30000

        ''' <summary>
        ''' The message text says 30 seconds, so it must change together with ResponseTimeoutMs.
        ''' </summary>
        Private Const ResponseTimeoutMessage As String =
            "ダウンロードサーバーから 30 秒以上応答がなかったため、中止しました。" & vbCrLf &
            "インターネット接続やファイアウォール設定を確認してから、もう一度お試しください。"

        ''' <summary>
        ''' The message text says 30 seconds, so it must change together with StallTimeoutMs.
        ''' </summary>
        Private Const StalledMessage As String =
            "ダウンロード中に通信が 30 秒以上止まったため、中止しました。" & vbCrLf &
            "インターネット接続を確認してから、もう一度お試しください。"

        ''' <summary>
        ''' The private constructor means the class is only a holder of shared members and cannot be
        ''' created.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' BitConverter renders the digest as "AB-CD-...". Removing the dashes gives plain
        ''' uppercase hex, and the case-insensitive compare lets a lowercase published digest match.
        ''' The checksum file must therefore contain the digest alone, apart from surrounding
        ''' whitespace. A mismatch stops the setup before anything is written to bin.
        ''' </summary>
        Private Shared Sub ValidatePackageHash(zipPath As String, checksumPath As String)
            Dim expectedHash = File.ReadAllText(checksumPath).Trim()
            Dim actualHash As String
            Using stream = File.OpenRead(zipPath)
                Using hasher = SHA256.Create()
                    actualHash = BitConverter.ToString(hasher.ComputeHash(stream)).Replace("-", String.Empty)
                End Using
            End Using

            If Not String.Equals(expectedHash, actualHash, StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException(
                    "配布元の SHA-256 と一致しないため、動画変換エンジンを配置しませんでした。" & vbCrLf &
                    "配布ファイルの更新直後は、時間をおいてからやり直してください。")
            End If
        End Sub

        ''' <summary>
        ''' After a response timeout, the abandoned GetResponseAsync task can still finish. This
        ''' continuation disposes whatever it produces, either the successful response or the
        ''' response carried by a WebException, so the connection is released. Reading t.Exception
        ''' also marks the failure as observed.
        ''' </summary>
        Private Shared Sub DiscardLateResponse(responseTask As Task(Of WebResponse))
            responseTask.ContinueWith(Sub(t)
                                          If t.Status = TaskStatus.RanToCompletion Then
                                              If t.Result IsNot Nothing Then t.Result.Dispose()
                                          ElseIf t.Exception IsNot Nothing Then
                                              For Each ex In t.Exception.InnerExceptions
                                                  Dim wex = TryCast(ex, WebException)
                                                  If wex IsNot Nothing AndAlso wex.Response IsNot Nothing Then
                                                      wex.Response.Dispose()
                                                  End If
                                              Next
                                          End If
                                      End Sub,
                                      TaskScheduler.Default)
        End Sub

        ''' <summary>
        ''' Any exception from Abort is swallowed. It is called from timer, cancellation and
        ''' thread-pool callbacks whose only purpose is to unblock pending I/O, and nothing there
        ''' would handle an error.
        ''' </summary>
        Private Shared Sub AbortQuietly(request As System.Net.HttpWebRequest)
            Try
                request.Abort()
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' The callback registered with ct.Register uses this, so Cancel returns at once instead of
        ''' running Abort synchronously on the cancelling thread.
        ''' </summary>
        Private Shared Sub AbortInBackground(request As System.Net.HttpWebRequest)
            Threading.ThreadPool.QueueUserWorkItem(Sub(state) AbortQuietly(request))
        End Sub

        ''' <summary>
        ''' Entries are matched by file name only, ignoring folder paths, so the two executables are
        ''' found wherever they sit in the archive. Each match is streamed to "&lt;final&gt;.part"
        ''' under a byte cap and then swapped into place. The loop stops once both are placed. A
        ''' later entry with the same name, met before that point, replaces the earlier one.
        ''' </summary>
        Private Shared Sub ExtractBinariesFromZip(zipPath As String, progress As IProgress(Of EngineSetupProgress), ct As CancellationToken)
            Dim binDirectory = FfmpegLocator.BinDirectoryPath
            If Not Directory.Exists(binDirectory) Then Directory.CreateDirectory(binDirectory)

            Dim ffmpegPlaced = False
            Dim ffprobePlaced = False

            Using archive = ZipFile.OpenRead(zipPath)
                For Each entry In archive.Entries
                    ct.ThrowIfCancellationRequested()
                    ' Directory entries have an empty Name.
                    If String.IsNullOrEmpty(entry.Name) Then Continue For

                    Dim isFfmpeg = String.Equals(entry.Name, "ffmpeg.exe", StringComparison.OrdinalIgnoreCase)
                    Dim isFfprobe = String.Equals(entry.Name, "ffprobe.exe", StringComparison.OrdinalIgnoreCase)
                    If Not isFfmpeg AndAlso Not isFfprobe Then Continue For

                    ' entry.Length is the uncompressed size declared in the archive header. It is
                    ' checked before anything is written, and the read loop below counts real
                    ' bytes as well.
                    If entry.Length > MaxEngineFileBytes Then
                        Throw New InvalidOperationException(UnexpectedPackageMessage)
                    End If

                    Dim finalPath = If(isFfmpeg, FfmpegLocator.FfmpegExePath, FfmpegLocator.FfprobeExePath)
                    Dim partPath = finalPath & ".part"

                    ' Progress jumps to 88 for ffmpeg and 94 for ffprobe, whatever order the
                    ' entries come in.
                    Report(progress, If(isFfmpeg, 88, 94), "展開・配置中...",
                           If(isFfmpeg,
                              "変換エンジン本体を配置しています...",
                              "動画解析モジュールを配置しています..."))

                    Try
                        If File.Exists(partPath) Then File.Delete(partPath)
                        Dim totalWritten As Long = 0
                        Using inStream = entry.Open()
                            Using outStream As New FileStream(partPath, FileMode.Create, FileAccess.Write, FileShare.None, 81920)
                                Dim buffer(81919) As Byte
                                While True
                                    ct.ThrowIfCancellationRequested()
                                    Dim bytesRead = inStream.Read(buffer, 0, buffer.Length)
                                    If bytesRead <= 0 Then Exit While
                                    totalWritten += bytesRead
                                    ' The cap is checked before Write, so the .part file never
                                    ' grows past MaxEngineFileBytes even if the declared length
                                    ' understated the content.
                                    If totalWritten > MaxEngineFileBytes Then
                                        Throw New InvalidOperationException(UnexpectedPackageMessage)
                                    End If
                                    outStream.Write(buffer, 0, bytesRead)
                                End While
                            End Using
                        End Using
                        ' A cancellation that arrives after the last read still prevents the
                        ' existing executable from being replaced.
                        ct.ThrowIfCancellationRequested()
                        ' Because extraction writes to the .part file first, an aborted or
                        ' oversized extraction never leaves a truncated exe at finalPath.
                        ReplaceEngineFile(partPath, finalPath)
                        If isFfmpeg Then ffmpegPlaced = True Else ffprobePlaced = True
                    Finally
                        Try
                            If File.Exists(partPath) Then File.Delete(partPath)
                        Catch
                        End Try
                    End Try

                    If ffmpegPlaced AndAlso ffprobePlaced Then Exit For
                Next
            End Using

            ' Both executables are required; an archive that holds only one of them fails here.
            If Not ffmpegPlaced OrElse Not ffprobePlaced Then
                Throw New InvalidOperationException("ダウンロードしたアーカイブ内に必要な動画変換エンジンが含まれていませんでした。")
            End If
        End Sub

        ''' <summary>
        ''' File.Replace swaps the new file over an existing exe, with Nothing meaning no backup
        ''' copy. File.Move handles the first install, where no destination exists yet.
        ''' Access-denied and file-in-use errors get a message naming the file. Other IO errors
        ''' propagate to SetupEngineAsync, where BuildFailureMessage maps them.
        ''' </summary>
        Private Shared Sub ReplaceEngineFile(partPath As String, destPath As String)
            Try
                If File.Exists(destPath) Then
                    File.Replace(partPath, destPath, Nothing)
                Else
                    File.Move(partPath, destPath)
                End If
            Catch ex As UnauthorizedAccessException
                Throw New InvalidOperationException(BuildReplaceFailedMessage(destPath), ex)
            Catch ex As IOException When UserFriendlyErrorHelper.IsFileInUseException(ex)
                Throw New InvalidOperationException(BuildReplaceFailedMessage(destPath), ex)
            End Try
        End Sub

        Private Shared Function BuildReplaceFailedMessage(destPath As String) As String
            Return "「bin」フォルダの " & Path.GetFileName(destPath) & " を" &
                "置き換えられませんでした（使用中か、読み取り専用の可能性があります）。" & Environment.NewLine &
                "変換中のときは終わるのを待つか、このアプリの他のウィンドウを" &
                "閉じてから、もう一度お試しください。"
        End Function

        ''' <summary>
        ''' The checks run in order: disk full anywhere in the inner chain, an unreadable archive
        ''' (InvalidDataException), access denied or file in use, and finally the exception's own
        ''' text in brackets. An IOException carrying the disk-full HResult therefore gets the space
        ''' message rather than the generic one.
        ''' </summary>
        Private Shared Function BuildFailureMessage(ex As Exception) As String
            If IsDiskFull(ex) Then
                Return "パソコンの空き容量が足りないため、動画変換エンジンを保存できませんでした。" & Environment.NewLine &
                       "不要なファイルを削除して 400MB 以上の空きを作ってから、もう一度お試しください。"
            End If

            If TypeOf ex Is InvalidDataException Then
                Return "ダウンロードしたファイルを展開できませんでした（ファイルが壊れている可能性があります）。" & Environment.NewLine &
                       "時間をおいて、もう一度お試しください。"
            End If

            If TypeOf ex Is UnauthorizedAccessException OrElse UserFriendlyErrorHelper.IsFileInUseException(ex) Then
                Return "作業用のファイルを保存または置き換えできなかったため、動画変換エンジンを準備できませんでした。" &
                       Environment.NewLine & "このアプリの他のウィンドウを閉じてから、もう一度お試しください。"
            End If

            ' If(ex.Message, String.Empty) keeps a null message from breaking Trim.
            Return "動画変換エンジンを準備できませんでした（" & If(ex.Message, String.Empty).Trim() & "）。" & Environment.NewLine &
                   "時間をおいて、もう一度お試しください。"
        End Function

        ''' <summary>
        ''' Walks the InnerException chain. For example, an InvalidOperationException wrapping an
        ''' IOException with HResultDiskFull returns True.
        ''' </summary>
        Private Shared Function IsDiskFull(ex As Exception) As Boolean
            Dim current = ex
            While current IsNot Nothing
                If current.HResult = HResultDiskFull OrElse current.HResult = HResultHandleDiskFull Then Return True
                current = current.InnerException
            End While
            Return False
        End Function

        ''' <summary>
        ''' Writes and deletes a GUID-named probe file. CreateNew fails rather than overwrite an
        ''' existing file. Failures surface as UnauthorizedAccessException or IOException, which
        ''' SetupEngineAsync translates.
        ''' </summary>
        Private Shared Sub VerifyBinDirectoryWritable()
            Dim probePath = Path.Combine(FfmpegLocator.BinDirectoryPath, ".write_check_" & Guid.NewGuid().ToString("N") & ".tmp")
            Using stream As New FileStream(probePath, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                stream.WriteByte(0)
            End Using
            File.Delete(probePath)
        End Sub

        ''' <summary>
        ''' Percent is clamped to 0–100. When progress is Nothing, as for the checksum download,
        ''' reporting does nothing.
        ''' </summary>
        Private Shared Sub Report(progress As IProgress(Of EngineSetupProgress), percent As Integer, statusText As String, detailText As String)
            If progress IsNot Nothing Then
                progress.Report(New EngineSetupProgress With {
                    .Percent = Math.Max(0, Math.Min(100, percent)),
                    .StatusText = statusText,
                    .DetailText = detailText
                })
            End If
        End Sub

        ''' <summary>
        ''' Each read arms a one-shot timer. If the read has not finished by the due time, the
        ''' watchdog sets Fired and aborts the request, which makes the pending ReadAsync fail. The
        ''' download loop then uses Fired to tell a stall apart from a plain connection loss.
        ''' </summary>
        Private NotInheritable Class StallWatchdog
            Implements IDisposable

            Private ReadOnly _request As System.Net.HttpWebRequest
            Private ReadOnly _timer As Threading.Timer
            ''' <summary>
            ''' 0 means not fired and 1 means fired. The timer thread sets it with Interlocked, the
            ''' download loop reads it with Volatile, and it is never reset.
            ''' </summary>
            Private _fired As Integer = 0

            Public Sub New(request As System.Net.HttpWebRequest)
                _request = request
                ' The timer starts disarmed because both the due time and the period are Infinite.
                _timer = New Threading.Timer(AddressOf OnElapsed, Nothing, Timeout.Infinite, Timeout.Infinite)
            End Sub

            Public ReadOnly Property Fired As Boolean
                Get
                    Return Volatile.Read(_fired) = 1
                End Get
            End Property

            ''' <summary>
            ''' The period is Infinite, so each arm can fire at most once.
            ''' </summary>
            Public Sub Arm(dueMs As Integer)
                _timer.Change(dueMs, Timeout.Infinite)
            End Sub

            Public Sub Disarm()
                _timer.Change(Timeout.Infinite, Timeout.Infinite)
            End Sub

            ''' <summary>
            ''' The flag is set before the abort, so when the abort makes ReadAsync throw, the catch
            ''' filter already sees Fired as True.
            ''' </summary>
            Private Sub OnElapsed(state As Object)
                Interlocked.Exchange(_fired, 1)
                AbortQuietly(_request)
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                _timer.Dispose()
            End Sub
        End Class

        ''' <summary>
        ''' The write check on bin runs before any download, so a read-only install folder fails
        ''' early. The checksum is fetched first without progress, which leaves the 5–80 range to
        ''' the archive download. The hash is checked before extraction, so bin is never touched by
        ''' an unverified archive.
        ''' </summary>
        Public Shared Async Function SetupEngineAsync(progress As IProgress(Of EngineSetupProgress), ct As CancellationToken) As Task
            If Not UserFriendlyErrorHelper.IsNetworkAvailable() Then
                Throw New InvalidOperationException(
                    "インターネットに接続されていないため、動画変換エンジンをダウンロードできませんでした。" & Environment.NewLine &
                    "ネットワーク接続を確認してから、もう一度お試しください。")
            End If

            ' EnsureBinDirectoryExists and the probe write fail here, instead of after a long
            ' download.
            Try
                FfmpegLocator.EnsureBinDirectoryExists()
                VerifyBinDirectoryWritable()
            Catch ex As UnauthorizedAccessException
                Throw New InvalidOperationException(
                    "アプリのフォルダへファイルを保存する権限がありません。" & Environment.NewLine &
                    "アプリのフォルダごとデスクトップやドキュメントなど書き込みできる場所へ移動してから、もう一度お試しください。", ex)
            Catch ex As IOException
                Throw New InvalidOperationException(
                    "動画変換エンジンの保存先フォルダを準備できませんでした。" & Environment.NewLine &
                    "空き容量やフォルダのアクセス権を確認してから、もう一度お試しください。", ex)
            End Try

            ' A GUID-named folder for each run keeps concurrent or leftover runs from sharing
            ' files.
            Dim tempWorkDir = Path.Combine(Path.GetTempPath(), "HeaderVideoEngineSetup_" & Guid.NewGuid().ToString("N"))
            Dim tempZipPath = Path.Combine(tempWorkDir, "engine_package.zip")
            Dim checksumPath = Path.Combine(tempWorkDir, "engine_package.zip.sha256")

            Try
                Directory.CreateDirectory(tempWorkDir)

                Report(progress, 2, "ダウンロードサーバーへ接続しています...", "接続中...")
                Await DownloadFileWithProgressAsync(
                    OfficialBuildZipUrl & ".sha256",
                    checksumPath,
                    MaxChecksumBytes,
                    Nothing,
                    ct).ConfigureAwait(False)

                Await DownloadFileWithProgressAsync(
                    OfficialBuildZipUrl,
                    tempZipPath,
                    MaxDownloadBytes,
                    progress,
                    ct).ConfigureAwait(False)

                ct.ThrowIfCancellationRequested()

                Report(progress, 80, "ダウンロードの確認中...", "配布元の SHA-256 と照合しています...")
                ValidatePackageHash(tempZipPath, checksumPath)

                ct.ThrowIfCancellationRequested()

                Report(progress, 82, "展開・配置中...", "動画変換エンジンを取り出しています...")
                ' Extraction is synchronous file I/O, so it runs on the thread pool. Passing ct to
                ' Task.Run also skips it entirely if cancellation is already requested.
                Await Task.Run(Sub() ExtractBinariesFromZip(tempZipPath, progress, ct), ct).ConfigureAwait(False)

                If Not FfmpegLocator.AreToolsAvailable() Then
                    Throw New InvalidOperationException("ダウンロードしたパッケージから必要な実行ファイルを取り出せませんでした。")
                End If
                Report(progress, 100, "準備完了", "動画変換エンジンの準備が完了しました。")
            Catch ex As OperationCanceledException
                Throw
            Catch ex As InvalidOperationException When Not TypeOf ex Is ObjectDisposedException
                Throw
            Catch ex As Exception
                Throw New InvalidOperationException(BuildFailureMessage(ex), ex)
            Finally
                Try
                    If Directory.Exists(tempWorkDir) Then Directory.Delete(tempWorkDir, True)
                Catch
                End Try
            End Try
        End Function

        Private Shared Async Function DownloadFileWithProgressAsync(url As String, destinationPath As String, maxBytes As Long, progress As IProgress(Of EngineSetupProgress), ct As CancellationToken) As Task
            Try
                ' Unless the process uses SystemDefault, where the OS chooses the protocol, TLS
                ' 1.2 is added to the process-wide set. This affects every later
                ' ServicePointManager-based request in the process.
                If System.Net.ServicePointManager.SecurityProtocol <> System.Net.SecurityProtocolType.SystemDefault Then
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.ServicePointManager.SecurityProtocol Or System.Net.SecurityProtocolType.Tls12
                End If
            Catch
            End Try

            Dim request = DirectCast(System.Net.WebRequest.Create(url), System.Net.HttpWebRequest)
            request.Method = "GET"
            ' Up to 10 redirects are followed automatically, and the final host is verified after
            ' the response arrives.
            request.AllowAutoRedirect = True
            request.MaximumAutomaticRedirections = 10
            request.Timeout = ResponseTimeoutMs
            request.ReadWriteTimeout = ResponseTimeoutMs
            request.UserAgent = "WELDALIA-HeaderVideoOptimizer/1.0"

            ' Cancellation aborts the request on the thread pool, which ends both the response
            ' wait and any pending read. Disposing the registration at the end keeps a later
            ' cancel from touching a finished request.
            Using ctRegistration = ct.Register(Sub() AbortInBackground(request))
                Using watchdog As New StallWatchdog(request)
                    Dim response As WebResponse = Await GetResponseWithTimeoutAsync(request, ct).ConfigureAwait(False)
                    Dim httpResponse = DirectCast(response, System.Net.HttpWebResponse)

                    Try
                        If httpResponse.ResponseUri Is Nothing OrElse
                           Not String.Equals(httpResponse.ResponseUri.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) OrElse
                           Not String.Equals(httpResponse.ResponseUri.Host, New Uri(OfficialBuildZipUrl).Host, StringComparison.OrdinalIgnoreCase) Then
                            Throw New InvalidOperationException(
                                "安全な接続（HTTPS）でダウンロードできなかったため、中止しました。" & Environment.NewLine &
                                "時間をおいて、もう一度お試しください。")
                        End If

                        ' ContentLength is -1 when the server sends no length. That passes the cap
                        ' check, and both the progress code and the final length check then take
                        ' their no-length paths.
                        Dim totalBytes As Long = httpResponse.ContentLength
                        If totalBytes > maxBytes Then
                            Throw New InvalidOperationException(UnexpectedPackageMessage)
                        End If
                        Dim downloadedBytes As Long = 0
                        Dim buffer(81919) As Byte
                        Dim lastReportTick As Long = 0

                        Using responseStream = httpResponse.GetResponseStream()
                            Using destinationStream As New FileStream(destinationPath, FileMode.Create, FileAccess.Write, FileShare.None, 81920, True)
                                If responseStream Is Nothing Then Throw New InvalidOperationException("ダウンロードデータの読み取りに失敗しました。")

                                While True
                                    ct.ThrowIfCancellationRequested()
                                    Dim bytesRead As Integer
                                    Try
                                        ' The watchdog is armed just before each read and disarmed
                                        ' in Finally, so it times only the wait for a single read,
                                        ' not disk writes or progress reports.
                                        watchdog.Arm(StallTimeoutMs)
                                        bytesRead = Await responseStream.ReadAsync(buffer, 0, buffer.Length, ct).ConfigureAwait(False)
                                    Catch ex As Exception When ct.IsCancellationRequested
                                        Throw New OperationCanceledException(ct)
                                    Catch ex As Exception When watchdog.Fired
                                        Throw New InvalidOperationException(StalledMessage, ex)
                                    Catch ex As IOException
                                        Throw New InvalidOperationException(ConnectionLostMessage, ex)
                                    Catch ex As WebException
                                        Throw New InvalidOperationException(ConnectionLostMessage, ex)
                                    Finally
                                        watchdog.Disarm()
                                    End Try
                                    If bytesRead <= 0 Then Exit While

                                    downloadedBytes += bytesRead
                                    ' This check runs before the write and is the only size limit
                                    ' when the server sent no Content-Length.
                                    If downloadedBytes > maxBytes Then
                                        Throw New InvalidOperationException(UnexpectedPackageMessage)
                                    End If
                                    Await destinationStream.WriteAsync(buffer, 0, bytesRead, ct).ConfigureAwait(False)

                                    ' Progress is reported about every 120 ms. Example: 50 MB of
                                    ' 100 MB gives a ratio of 0.5, and 5 + CInt(37.5) = 43. A
                                    ' complete download maps to 80. With no known length the value
                                    ' stays at a fixed 40.
                                    Dim nowTick As Long = Environment.TickCount
                                    If Math.Abs(nowTick - lastReportTick) >= 120 Then
                                        lastReportTick = nowTick
                                        Dim downloadedMb = downloadedBytes / 1048576.0
                                        If totalBytes > 0 Then
                                            Dim totalMb = totalBytes / 1048576.0
                                            Dim ratio = Math.Max(0.0, Math.Min(1.0, downloadedBytes / totalBytes))
                                            Dim mappedPercent = 5 + CInt(ratio * 75.0)
                                            Report(progress, mappedPercent, "ダウンロード中...",
                                                   String.Format(CultureInfo.InvariantCulture, "ダウンロード中... {0:F1} MB / {1:F1} MB", downloadedMb, totalMb))
                                        Else
                                            Report(progress, 40, "ダウンロード中...",
                                                   String.Format(CultureInfo.InvariantCulture, "ダウンロード中... {0:F1} MB", downloadedMb))
                                        End If
                                    End If
                                End While
                            End Using
                        End Using

                        ' When a length was announced, a shortfall means the stream ended early.
                        ' For example, 100 bytes announced and 60 received gives
                        ' ConnectionLostMessage.
                        If totalBytes > 0 AndAlso downloadedBytes <> totalBytes Then
                            Throw New InvalidOperationException(ConnectionLostMessage)
                        End If
                    Finally
                        If httpResponse IsNot Nothing Then httpResponse.Dispose()
                    End Try
                End Using
            End Using
        End Function

        ''' <summary>
        ''' The response is raced against a Task.Delay of ResponseTimeoutMs linked to ct, so either
        ''' the timeout or cancellation ends the wait. Task.Run starts GetResponseAsync off the
        ''' caller's thread.
        ''' </summary>
        Private Shared Async Function GetResponseWithTimeoutAsync(request As System.Net.HttpWebRequest, ct As CancellationToken) As Task(Of WebResponse)
            Dim responseTask = Task.Run(Function() request.GetResponseAsync())
            Using timeoutCts = CancellationTokenSource.CreateLinkedTokenSource(ct)
                Dim winner = Await Task.WhenAny(responseTask, Task.Delay(ResponseTimeoutMs, timeoutCts.Token)).ConfigureAwait(False)
                ' Cancelling the linked source stops the losing Delay and releases its timer when
                ' the response wins.
                timeoutCts.Cancel()
                ' If the delay won, the request is aborted and the pending task is left to
                ' DiscardLateResponse. Cancellation is reported if ct caused the end, and a
                ' timeout otherwise.
                If winner IsNot responseTask Then
                    AbortInBackground(request)
                    DiscardLateResponse(responseTask)

                    If ct.IsCancellationRequested Then
                        Throw New OperationCanceledException(ct)
                    End If

                    Throw New InvalidOperationException(ResponseTimeoutMessage)
                End If
            End Using

            ' responseTask has already completed here. An HTTP error status arrives as a
            ' WebException whose response is disposed before the exception is translated.
            Try
                Return Await responseTask.ConfigureAwait(False)
            Catch ex As WebException
                If ex.Response IsNot Nothing Then ex.Response.Dispose()
                If ct.IsCancellationRequested Then Throw New OperationCanceledException(ct)
                Throw New InvalidOperationException(
                    "ダウンロードサーバーへ接続できませんでした。" & Environment.NewLine &
                    "インターネット接続やファイアウォール設定をご確認のうえ、しばらくしてから再度お試しください。", ex)
            End Try
        End Function

    End Class
End Namespace
