' Turns file-system and network failures around video conversion into Japanese messages for the
' user, in two stages. The Ensure methods probe real access before work starts, by opening streams
' or writing a throwaway file, and rethrow failures with explanatory text. FormatExceptionMessage
' later classifies any exception: it recognises those same texts by substring and passes them
' through unchanged, so the phrases in both places must stay in sync. Other cases are decided by
' HRESULTs, exception types and lower-cased English message fragments, checked in a fixed priority
' order.
Imports System.Linq
Imports System.Text

Namespace Services

Public NotInheritable Class UserFriendlyErrorHelper

    ''' <summary>
    ''' Each constant is a Win32 error code in HRESULT form, the 0x8007 prefix plus the code,
    ''' compared with Exception.HResult. Visual Basic types these hex literals as negative Integers,
    ''' which is the same signed form that HResult returns.
    ''' </summary>
    Private Const HResultSharingViolation As Integer = &H80070020
    Private Const HResultLockViolation As Integer = &H80070021
    Private Const HResultDiskFull As Integer = &H80070070
    Private Const HResultHandleDiskFull As Integer = &H80070027
    Private Const HResultNetworkPathNotFound As Integer = &H80070035
    Private Const HResultNetworkNameNotFound As Integer = &H80070043
    Private Const HResultNetworkUnreachable As Integer = &H800704CF
    Private Const HResultAccessDenied As Integer = &H80070005

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reports only whether a network connection is up at the interface level, not whether a given
    ''' share answers. Any exception is treated as offline.
    ''' </summary>
    Public Shared Function IsNetworkAvailable() As Boolean
        Try
            Return System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A path starting with two backslashes counts as UNC without touching the disk; otherwise the
    ''' drive type of its root decides, so a mapped drive letter counts as network. A relative path
    ''' such as "clip.mp4" has an empty root and returns False, as does any swallowed DriveInfo
    ''' failure.
    ''' </summary>
    Public Shared Function IsNetworkPath(filePath As String) As Boolean
        If System.String.IsNullOrWhiteSpace(filePath) Then
            Return False
        End If

        If filePath.StartsWith("\\", System.StringComparison.Ordinal) Then
            Return True
        End If

        Try
            Dim root As String = System.IO.Path.GetPathRoot(filePath)
            If Not System.String.IsNullOrEmpty(root) Then
                Dim drive As New System.IO.DriveInfo(root)
                Return drive.DriveType = System.IO.DriveType.Network
            End If
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' The offline test runs before File.Exists, so an unreachable share gives the offline message
    ''' instead of a misleading not-found one. The open uses FileShare.ReadWrite, so a file another
    ''' program has open, even for writing, still passes. IOExceptions that IsFileInUseException
    ''' does not recognise reach the caller unchanged.
    ''' </summary>
    Public Shared Sub EnsureInputFileReadable(inputPath As String)
        If System.String.IsNullOrWhiteSpace(inputPath) Then
            Throw New System.InvalidOperationException("動画ファイルのパスが指定されていません。")
        End If

        If IsNetworkPath(inputPath) AndAlso Not IsNetworkAvailable() Then
            Throw New System.IO.IOException(
                "現在オフライン状態のため、ネットワーク上の動画ファイルにアクセスできません。" &
                System.Environment.NewLine &
                "ネットワーク接続を確認するか、動画ファイルをパソコン内（デスクトップ等）にコピーしてから読み込んでください。")
        End If

        If Not System.IO.File.Exists(inputPath) Then
            If IsNetworkPath(inputPath) Then
                Throw New System.IO.FileNotFoundException(
                    "ネットワーク上の動画ファイルが見つかりません（共有フォルダが切断されているか、移動・削除された可能性があります）。",
                    inputPath)
            End If

            Throw New System.IO.FileNotFoundException(
                "指定された動画ファイルが見つかりません（移動または削除された可能性があります）。",
                inputPath)
        End If

        Try
            Using stream As New System.IO.FileStream(
                inputPath,
                System.IO.FileMode.Open,
                System.IO.FileAccess.Read,
                System.IO.FileShare.ReadWrite)
            End Using
        Catch ex As System.UnauthorizedAccessException
            Throw New System.UnauthorizedAccessException(
                "入力動画ファイルを読み取る権限がありません。" &
                System.Environment.NewLine &
                "ファイルのアクセス許可を確認するか、ご自身のドキュメントフォルダ等へコピーしてからお試しください。",
                ex)
        Catch ex As System.IO.IOException When IsFileInUseException(ex)
            Throw New System.IO.IOException(
                "入力動画ファイルが他のアプリ（動画編集ソフトや変換ツール等）で排他ロックされているため読み込めません。" &
                System.Environment.NewLine &
                "対象ファイルを開いているアプリを閉じてから、もう一度お試しください。",
                ex)
        End Try
    End Sub

    ''' <summary>
    ''' The folder is validated and, as a side effect, created before any file test.
    ''' GetDirectoryName gives an empty string for a bare name such as "out.webm" and Nothing for a
    ''' root such as "C:\"; both end in the invalid-folder error.
    ''' </summary>
    Public Shared Sub EnsureOutputWritable(outputWebmPath As String, outputPosterWebpPath As String)
        If System.String.IsNullOrWhiteSpace(outputWebmPath) Then
            Throw New System.InvalidOperationException("出力先の保存ファイルパスを指定してください。")
        End If

        If IsNetworkPath(outputWebmPath) AndAlso Not IsNetworkAvailable() Then
            Throw New System.IO.IOException(
                "現在オフライン状態のため、ネットワーク上の保存先フォルダへ書き込めません。" &
                System.Environment.NewLine &
                "ネットワーク接続を確認するか、ローカルPC内（デスクトップやドキュメント等）を保存先に指定してください。")
        End If

        Dim outputDirectoryPath As String = System.IO.Path.GetDirectoryName(outputWebmPath)
        If System.String.IsNullOrEmpty(outputDirectoryPath) Then
            Throw New System.InvalidOperationException("保存先フォルダのパスが正しくありません。")
        End If

        ' IOExceptions other than DirectoryNotFoundException, such as a full disk during the probe
        ' write, are not caught here.
        Try
            If Not System.IO.Directory.Exists(outputDirectoryPath) Then
                System.IO.Directory.CreateDirectory(outputDirectoryPath)
            End If

            ' The "N" format gives 32 hex digits with no hyphens, making the probe name unique per
            ' call. CreateNew fails rather than overwrite a file that already exists.
            Dim testFilePath As String = System.IO.Path.Combine(
                outputDirectoryPath,
                ".hvo_write_test_" & System.Guid.NewGuid().ToString("N") & ".tmp")

            Using stream As New System.IO.FileStream(
                testFilePath,
                System.IO.FileMode.CreateNew,
                System.IO.FileAccess.Write,
                System.IO.FileShare.None)
                stream.WriteByte(0)
            End Using

            System.IO.File.Delete(testFilePath)
        Catch ex As System.UnauthorizedAccessException
            Throw New System.UnauthorizedAccessException(
                "保存先フォルダへの書き込み権限がありません。" &
                System.Environment.NewLine &
                "「" & outputDirectoryPath & "」はシステム保護または読み取り専用の可能性があります。" &
                System.Environment.NewLine &
                "「デスクトップ」「ドキュメント」「ダウンロード」など書き込み可能なフォルダを保存先に指定してください。",
                ex)
        Catch ex As System.Security.SecurityException
            Throw New System.UnauthorizedAccessException(
                "セキュリティ制限により保存先フォルダへ書き込めませんでした。別の書き込み可能なフォルダを指定してください。",
                ex)
        Catch ex As System.IO.DirectoryNotFoundException
            Throw New System.IO.DirectoryNotFoundException(
                "保存先ドライブまたはフォルダが見つかりません（外付けドライブの切断やネットワークオフラインの可能性があります）。",
                ex)
        End Try

        CheckExistingOutputFileWritable(outputWebmPath)

        If Not System.String.IsNullOrWhiteSpace(outputPosterWebpPath) Then
            CheckExistingOutputFileWritable(outputPosterWebpPath)
        End If
    End Sub

    ''' <summary>
    ''' A missing file needs no check, because the probe write has already shown that the folder is
    ''' writable. The read-only attribute is tested first so that case gets its own message.
    ''' FileShare.None is stricter than the input check: any other open handle, even a viewer's read
    ''' handle, triggers the in-use message.
    ''' </summary>
    Private Shared Sub CheckExistingOutputFileWritable(filePath As String)
        If Not System.IO.File.Exists(filePath) Then
            Return
        End If

        Dim attributes As System.IO.FileAttributes = System.IO.File.GetAttributes(filePath)
        If (attributes And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
            Throw New System.UnauthorizedAccessException(
                "保存先ファイル「" & System.IO.Path.GetFileName(filePath) & "」は読み取り専用属性になっているため上書きできません。" &
                System.Environment.NewLine &
                "読み取り専用を解除するか、別のファイル名を指定してください。")
        End If

        Try
            Using stream As New System.IO.FileStream(
                filePath,
                System.IO.FileMode.Open,
                System.IO.FileAccess.ReadWrite,
                System.IO.FileShare.None)
            End Using
        Catch ex As System.UnauthorizedAccessException
            Throw New System.UnauthorizedAccessException(
                "保存先ファイル「" & System.IO.Path.GetFileName(filePath) & "」への書き込み権限がありません。" &
                System.Environment.NewLine &
                "別のファイル名または別のフォルダを保存先に指定してください。",
                ex)
        Catch ex As System.IO.IOException When IsFileInUseException(ex)
            Throw New System.IO.IOException(
                "保存先ファイル「" & System.IO.Path.GetFileName(filePath) & "」が他のアプリ（動画プレイヤー・ブラウザ・エクスプローラーのプレビュー等）で使用中のため上書きできません。" &
                System.Environment.NewLine &
                "開いているアプリを閉じてから再実行するか、別の保存先ファイル名を指定してください。",
                ex)
        End Try
    End Sub

    ''' <summary>
    ''' The first matching branch wins, so reordering the branches changes results. For example, an
    ''' IOException with the sharing-violation HRESULT whose text says "access is denied" gets the
    ''' in-use explanation, because that branch comes before the permission one. Texts from the
    ''' Ensure methods that contain none of the listed phrases, such as the not-found ones, fall
    ''' through to the type-based branches.
    ''' </summary>
    Public Shared Function FormatExceptionMessage(ex As System.Exception, contextAction As String) As String
        If ex Is Nothing Then
            Return contextAction & "中に不明なエラーが発生しました。"
        End If

        Dim rawMessage As String = If(ex.Message, System.String.Empty)
        Dim lowered As String = rawMessage.ToLowerInvariant()

        If rawMessage.Contains("使用中のため") OrElse
           rawMessage.Contains("書き込み権限がありません") OrElse
           rawMessage.Contains("読み取る権限がありません") OrElse
           rawMessage.Contains("現在オフライン状態") OrElse
           rawMessage.Contains("読み取り専用属性") OrElse
           rawMessage.Contains("排他ロックされている") Then

            Return rawMessage
        End If

        ' The HRESULT test walks inner exceptions, while the text fragments catch locks that are
        ' described in words under a different HResult.
        If IsFileInUseException(ex) OrElse
           lowered.Contains("being used by another process") OrElse
           lowered.Contains("sharing violation") OrElse
           lowered.Contains("resource busy") OrElse
           lowered.Contains("cannot access the file") Then

            Return contextAction & "に失敗しました。" &
                   System.Environment.NewLine &
                   System.Environment.NewLine &
                   "【原因】対象ファイルが他のアプリ（動画プレイヤー・ブラウザ・編集ソフト等）で開かれているため、アクセスできませんでした。" &
                   System.Environment.NewLine &
                   "【対処】ファイルを開いているアプリを閉じてから再実行するか、別の保存ファイル名を指定してください。"
        End If

        ' Unlike the in-use and network tests, the access-denied HRESULT is compared on the outer
        ' exception only. The disk-full codes below are handled the same way.
        If TypeOf ex Is System.UnauthorizedAccessException OrElse
           TypeOf ex Is System.Security.SecurityException OrElse
           ex.HResult = HResultAccessDenied OrElse
           lowered.Contains("permission denied") OrElse
           lowered.Contains("access is denied") OrElse
           lowered.Contains("access to the path") Then

            Return contextAction & "に失敗しました。" &
                   System.Environment.NewLine &
                   System.Environment.NewLine &
                   "【原因】ファイルまたはフォルダへのアクセス権限が不足しています（システム保護フォルダや読み取り専用ファイルの可能性があります）。" &
                   System.Environment.NewLine &
                   "【対処】「デスクトップ」「ドキュメント」「ダウンロード」など、書き込み権限のあるフォルダを指定して再度お試しください。"
        End If

        If IsNetworkOfflineException(ex) OrElse
           lowered.Contains("network path was not found") OrElse
           lowered.Contains("network name cannot be found") OrElse
           lowered.Contains("unreachable") Then

            Return contextAction & "に失敗しました。" &
                   System.Environment.NewLine &
                   System.Environment.NewLine &
                   "【原因】ネットワークまたは共有フォルダへ接続できませんでした（オフライン状態・VPN切断・サーバー未接続の可能性があります）。" &
                   System.Environment.NewLine &
                   "【対処】インターネット／社内ネットワーク接続をご確認いただくか、ローカルPC内へファイルをコピーしてお試しください。"
        End If

        If ex.HResult = HResultDiskFull OrElse
           ex.HResult = HResultHandleDiskFull OrElse
           lowered.Contains("no space left on device") OrElse
           lowered.Contains("not enough space") Then

            Return contextAction & "に失敗しました。" &
                   System.Environment.NewLine &
                   System.Environment.NewLine &
                   "【原因】保存先ドライブ（または一時作業フォルダ）の空き容量が不足しています。" &
                   System.Environment.NewLine &
                   "【対処】不要なファイルを削除して空き容量を確保するか、十分な空き容量がある別ドライブを保存先に指定してください。"
        End If

        If TypeOf ex Is System.IO.PathTooLongException Then
            Return contextAction & "に失敗しました。" &
                   System.Environment.NewLine &
                   System.Environment.NewLine &
                   "【原因】フォルダ階層またはファイル名が長すぎます。" &
                   System.Environment.NewLine &
                   "【対処】短いファイル名にするか、より浅い階層のフォルダへ保存してください。"
        End If

        ' Instead of a remedy line, this branch appends the raw message, which usually names the
        ' path. The offline note is added only if no network is up at formatting time.
        If TypeOf ex Is System.IO.FileNotFoundException OrElse
           TypeOf ex Is System.IO.DirectoryNotFoundException Then

            Dim offlineHint As String =
                If(Not IsNetworkAvailable(),
                   System.Environment.NewLine & "※現在オフライン状態のため、ネットワークドライブ上のファイルにはアクセスできません。",
                   System.String.Empty)

            Return contextAction & "に失敗しました。" &
                   System.Environment.NewLine &
                   System.Environment.NewLine &
                   "【原因】指定されたファイルまたはフォルダが見つかりませんでした。" &
                   offlineHint &
                   System.Environment.NewLine &
                   "【詳細】" & rawMessage
        End If

        ' These fragments are phrases that a video decoder reports for unreadable or truncated
        ' input.
        If lowered.Contains("invalid data found") OrElse
           lowered.Contains("moov atom not found") OrElse
           lowered.Contains("could not find codec parameters") Then

            Return contextAction & "に失敗しました。" &
                   System.Environment.NewLine &
                   System.Environment.NewLine &
                   "【原因】動画ファイルが破損しているか、未対応の形式で保存されている可能性があります。" &
                   System.Environment.NewLine &
                   "【対処】通常のプレイヤーで再生できる動画ファイルかご確認のうえ、再度お試しください。"
        End If

        ' Unrecognised errors keep the raw message under a heading, with no line break after it.
        Dim fallbackBuilder As New System.Text.StringBuilder()
        fallbackBuilder.AppendLine(contextAction & "中にエラーが発生しました。")
        fallbackBuilder.AppendLine()
        fallbackBuilder.AppendLine("【詳細内容】")
        fallbackBuilder.Append(rawMessage)
        Return fallbackBuilder.ToString()
    End Function

    ''' <summary>
    ''' Only builds the prompt text and inserts url as given. The closing question assumes the
    ''' caller shows a Yes/No dialog and acts on the answer.
    ''' </summary>
    Public Shared Function BuildOfflineLinkMessage(url As String) As String
        Dim builder As New System.Text.StringBuilder()
        builder.AppendLine("現在パソコンがオフライン状態（インターネット未接続）のため、Webページを表示できない可能性があります。")
        builder.AppendLine()
        builder.AppendLine("・対象URL：" & url)
        builder.AppendLine("・補足：本ツールの動画最適化機能自体は、bin フォルダに ffmpeg.exe が配置されていればオフラインでもそのままご利用いただけます。")
        builder.AppendLine()
        builder.Append("このまま既定のブラウザで開きますか？（「いいえ」を選ぶとURLをクリップボードにコピーします）")
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Recurses down the InnerException chain and returns True at the first level with a sharing or
    ''' lock violation. For example, a wrapper around an IOException carrying &amp;H80070021 returns
    ''' True.
    ''' </summary>
    Public Shared Function IsFileInUseException(ex As System.Exception) As Boolean
        If ex Is Nothing Then
            Return False
        End If

        Dim code As Integer = ex.HResult
        If code = HResultSharingViolation OrElse code = HResultLockViolation Then
            Return True
        End If

        If ex.InnerException IsNot Nothing Then
            Return IsFileInUseException(ex.InnerException)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Any WebException counts as offline whatever its status. Otherwise the three network HRESULTs
    ''' are checked at every level of the inner-exception chain.
    ''' </summary>
    Public Shared Function IsNetworkOfflineException(ex As System.Exception) As Boolean
        If ex Is Nothing Then
            Return False
        End If

        If TypeOf ex Is System.Net.WebException Then
            Return True
        End If

        Dim code As Integer = ex.HResult
        If code = HResultNetworkPathNotFound OrElse
           code = HResultNetworkNameNotFound OrElse
           code = HResultNetworkUnreachable Then

            Return True
        End If

        If ex.InnerException IsNot Nothing Then
            Return IsNetworkOfflineException(ex.InnerException)
        End If

        Return False
    End Function

End Class

End Namespace
