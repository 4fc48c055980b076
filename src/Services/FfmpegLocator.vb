' Finds ffmpeg.exe and ffprobe.exe in the bin folder under the application base directory, checks
' that they exist, and builds Japanese guidance messages when tools or the AV1 encoder are
' missing. To see which encoders exist, it runs ffmpeg -encoders and parses the names from the
' output. The result is kept in two shared fields, guarded together by one lock and keyed by the
' executable's path, size and write time, so replacing the file forces a new query. Failed or
' empty queries are not cached, and IsEncoderAvailable then answers True.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Services
    ''' <summary>
    ''' bin フォルダ内の ffmpeg.exe / ffprobe.exe の存在を確認するユーティリティと、
    ''' ユーザー向けの「なぜ使えないか」「どうすれば解決するか」を伝えるガイド文を提供する。
    ''' </summary>
    Public NotInheritable Class FfmpegLocator
        ''' <summary>
        ''' Encoder name that callers can pass to IsEncoderAvailable.
        ''' </summary>
        Public Const Av1EncoderName As String = "libsvtav1"

        Private Shared ReadOnly _encoderCacheLock As New Object()
        ''' <summary>
        ''' Has the form "fullpath|length|ticks", so a replaced or rewritten ffmpeg.exe no longer
        ''' matches and the cached set is discarded.
        ''' </summary>
        Private Shared _encoderCacheKey As String = Nothing
        ''' <summary>
        ''' Compared case-insensitively; Nothing until a query yields at least one name.
        ''' </summary>
        Private Shared _encoderNames As HashSet(Of String) = Nothing

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property BinDirectoryPath As String
            Get
                ' Resolved on every access from the base directory, not the current directory, so
                ' it does not depend on the working folder.
                Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bin")
            End Get
        End Property

        Public Shared ReadOnly Property FfmpegExePath As String
            Get
                Return Path.Combine(BinDirectoryPath, "ffmpeg.exe")
            End Get
        End Property

        Public Shared ReadOnly Property FfprobeExePath As String
            Get
                Return Path.Combine(BinDirectoryPath, "ffprobe.exe")
            End Get
        End Property

        Public Shared Function IsFfmpegAvailable() As Boolean
            Return File.Exists(FfmpegExePath)
        End Function

        Public Shared Function IsFfprobeAvailable() As Boolean
            Return File.Exists(FfprobeExePath)
        End Function

        Public Shared Function AreToolsAvailable() As Boolean
            Return IsFfmpegAvailable() AndAlso IsFfprobeAvailable()
        End Function

        ''' <summary>
        ''' A Nothing set means ffmpeg is absent, timed out, threw, or listed nothing, and in all
        ''' those cases this answers True, so only a successful listing that lacks the name gives
        ''' False.
        ''' </summary>
        Public Shared Function IsEncoderAvailable(encoderName As String) As Boolean
            Dim encoderNames = GetEncoderNames()
            Return encoderNames Is Nothing OrElse encoderNames.Contains(encoderName)
        End Function

        Private Shared Function GetEncoderNames() As HashSet(Of String)
            Try
                Dim ffmpegFile = New FileInfo(FfmpegExePath)
                If Not ffmpegFile.Exists Then
                    Return Nothing
                End If

                Dim cacheKey = String.Join("|", ffmpegFile.FullName,
                                           ffmpegFile.Length.ToString(CultureInfo.InvariantCulture),
                                           ffmpegFile.LastWriteTimeUtc.Ticks.ToString(CultureInfo.InvariantCulture))

                ' The lock covers only the cache check, so ffmpeg runs unlocked. Two threads with
                ' a stale cache may both query, and the later write wins.
                SyncLock _encoderCacheLock
                    If _encoderNames IsNot Nothing AndAlso String.Equals(_encoderCacheKey, cacheKey, StringComparison.Ordinal) Then
                        Return _encoderNames
                    End If
                End SyncLock

                Dim startInfo As New ProcessStartInfo(ffmpegFile.FullName, "-hide_banner -encoders") With {
                    .UseShellExecute = False,
                    .CreateNoWindow = True,
                    .RedirectStandardOutput = True,
                    .RedirectStandardError = True,
                    .StandardOutputEncoding = Encoding.UTF8
                }

                Dim encoderSet = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                Using proc = Process.Start(startInfo)
                    Dim stdOut = proc.StandardOutput.ReadToEndAsync()
                    ' Stderr is drained too, so a full error pipe cannot stall the child before it
                    ' exits.
                    proc.StandardError.ReadToEndAsync()

                    ' Waits up to 10 seconds, then kills the process. No set is cached, so the
                    ' next call tries again.
                    If Not proc.WaitForExit(10000) Then
                        Try
                            proc.Kill()
                        Catch
                        End Try
                        Return Nothing
                    End If

                    ' After exit, allows up to 5 more seconds for the stdout read to finish.
                    If Not stdOut.Wait(5000) Then
                        Return Nothing
                    End If

                    Dim lines = stdOut.Result.Split({ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                    For Each line In lines
                        ' A listing line such as " V....D libsvtav1 description" splits into
                        ' tokens whose second one, "libsvtav1", is added. Header and legend lines
                        ' with two or more tokens also add their second token.
                        Dim parts = line.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                        If parts.Length >= 2 Then
                            encoderSet.Add(parts(1))
                        End If
                    Next
                End Using

                ' An empty parse is treated as a failed query and is left uncached.
                If encoderSet.Count = 0 Then
                    Return Nothing
                End If

                SyncLock _encoderCacheLock
                    _encoderCacheKey = cacheKey
                    _encoderNames = encoderSet
                End SyncLock
                Return encoderSet
            Catch
                Return Nothing
            End Try
        End Function

        Public Shared Function BuildMissingAv1EncoderMessage() As String
            Dim sb As New System.Text.StringBuilder()
            sb.AppendLine("現在準備されている動画変換エンジンでは、AV1 方式での書き出しに対応していません。")
            sb.AppendLine()
            ' Ends with Append, so the message has no trailing newline.
            sb.Append("右上の［詳細設定］から映像方式を「VP9（全ブラウザ対応・高速・おすすめ）」へ切り替えて、もう一度お試しください。")
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' bin フォルダが存在しない場合は作成する。
        ''' </summary>
        Public Shared Sub EnsureBinDirectoryExists()
            If Not Directory.Exists(BinDirectoryPath) Then
                Directory.CreateDirectory(BinDirectoryPath)
            End If
        End Sub

        ''' <summary>
        ''' 不足している実行ファイルを説明し、入手手順／コピー先を案内する分かりやすいメッセージを組み立てる。
        ''' </summary>
        Public Shared Function BuildMissingToolsGuideMessage() As String
            ' Presence is checked again at call time, so only files missing right now are listed.
            ' If both exist, the heading has no entries.
            Dim missing As New List(Of String)()
            If Not IsFfmpegAvailable() Then
                missing.Add("・ffmpeg.exe")
            End If
            If Not IsFfprobeAvailable() Then
                missing.Add("・ffprobe.exe")
            End If

            Dim sb As New System.Text.StringBuilder()
            sb.AppendLine("動画の解析・変換に必要な動画変換エンジン（FFmpeg）が「bin」フォルダ内に見つかりませんでした。")
            sb.AppendLine("インターネットに接続できる場合は、［ツール］→［動画変換エンジンの確認・自動準備...］から自動で準備できます。")
            sb.AppendLine("手動で準備する場合は、次の手順でファイルを配置してください。")
            sb.AppendLine()
            sb.AppendLine("【不足しているファイル】")
            For Each item In missing
                sb.AppendLine("  " & item)
            Next
            sb.AppendLine()
            sb.AppendLine("【配置先フォルダ】")
            sb.AppendLine("  " & BinDirectoryPath)
            sb.AppendLine()
            sb.AppendLine("【セットアップ手順】")
            sb.AppendLine("1. FFmpeg の Windows 版配布サイト（FFmpeg 公式サイトが案内する gyan.dev の ffmpeg-release-essentials.zip 等）から入手します。")
            sb.AppendLine("2. 解凍したフォルダ内の「ffmpeg.exe」と「ffprobe.exe」の2つを、上記の「bin」フォルダにコピーしてください。")
            ' The offline section is added only when IsNetworkAvailable returns False.
            If Not UserFriendlyErrorHelper.IsNetworkAvailable() Then
                sb.AppendLine()
                sb.AppendLine("【オフライン環境でのご案内】")
                sb.AppendLine("現在オフライン状態のため、このPCから直接ダウンロードできません。")
                sb.AppendLine("インターネット接続可能な環境で上記2ファイルを入手して「bin」フォルダへコピーしていただければ、変換処理自体は完全オフラインで動作します。")
            End If
            sb.AppendLine()
            ' The closing yes/no question is the last line, with no trailing newline.
            sb.Append("今すぐ配置先の「bin」フォルダをエクスプローラーで開きますか？")

            Return sb.ToString()
        End Function
    End Class
End Namespace
