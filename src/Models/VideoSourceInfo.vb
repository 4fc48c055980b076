' Holds metadata read from a source video (path, byte size, dimensions, duration, frame rate,
' codec name and whether audio exists) and formats it for display. The resolution, duration and
' frame-rate display properties return "-" when their values are zero or negative, so an instance
' with no values filled in shows placeholders. The shared FormatByteSize is also used by
' ConvertResult, so its format affects both the source details and the conversion summary.
Imports System.Globalization
Imports System.IO

Namespace Models
''' <summary>
''' 元動画ファイルから抽出したメタ情報を保持する値オブジェクト。
''' UI 表示・変換判定に使用する。
''' </summary>
Public Class VideoSourceInfo
    Public Property FilePath As String = String.Empty
    Public Property FileSizeBytes As Long = 0
    Public Property Width As Integer = 0
    Public Property Height As Integer = 0
    Public Property DurationSec As Double = 0
    Public Property FrameRate As Double = 0
    Public Property VideoCodec As String = String.Empty
    Public Property HasAudio As Boolean = False

    ''' <summary>ファイル名（拡張子あり、パスなし）</summary>
    Public ReadOnly Property FileName As String
        Get
            ' A blank path returns an empty name instead of being passed to Path.GetFileName.
            If String.IsNullOrWhiteSpace(FilePath) Then Return String.Empty
            Return System.IO.Path.GetFileName(FilePath)
        End Get
    End Property

    ''' <summary>ファイルサイズ（MB）</summary>
    Public ReadOnly Property FileSizeMb As Double
        Get
            Return FileSizeBytes / (1024.0 * 1024.0)
        End Get
    End Property

    ''' <summary>ファイルサイズを "N.NN MB" または "N.N KB (N.NN MB)" 形式で返す</summary>
    Public ReadOnly Property FileSizeDisplay As String
        Get
            Return FormatByteSize(FileSizeBytes)
        End Get
    End Property

    ''' <summary>解像度 "幅 × 高さ" 表示</summary>
    Public ReadOnly Property ResolutionDisplay As String
        Get
            ' If either dimension is 0 or less a dash is shown rather than a size such as 0 ×
            ' 1080.
            If Width <= 0 OrElse Height <= 0 Then Return "-"
            Return String.Format(CultureInfo.InvariantCulture, "{0} × {1} px", Width, Height)
        End Get
    End Property

    ''' <summary>再生時間 "MM:SS.S" と秒換算を返す</summary>
    Public ReadOnly Property DurationDisplay As String
        Get
            If DurationSec <= 0 Then Return "-"
            ' The tenths digit is Milliseconds \ 100, which truncates: 65.46 s shows 01:05.4
            ' (65.46秒), while the bracketed seconds keep two decimals.
            Dim span As TimeSpan = TimeSpan.FromSeconds(DurationSec)
            ' From one hour up an hours field is added; e.g. 3725.46 s shows 01:02:05.4
            ' (3725.46秒).
            If span.TotalHours >= 1 Then
                Return String.Format(CultureInfo.InvariantCulture, "{0:D2}:{1:D2}:{2:D2}.{3:D1} ({4:F2}秒)", CInt(Math.Floor(span.TotalHours)), span.Minutes, span.Seconds, span.Milliseconds \ 100, DurationSec)
            Else
                Return String.Format(CultureInfo.InvariantCulture, "{0:D2}:{1:D2}.{2:D1} ({3:F2}秒)", span.Minutes, span.Seconds, span.Milliseconds \ 100, DurationSec)
            End If
        End Get
    End Property

    ''' <summary>フレームレート表示</summary>
    Public ReadOnly Property FrameRateDisplay As String
        Get
            If FrameRate <= 0 Then Return "-"
            Return String.Format(CultureInfo.InvariantCulture, "{0:F2} fps", FrameRate)
        End Get
    End Property

    ''' <summary>byte 値を "N.N KB (N.NN MB)" または "N.NN MB" 形式にフォーマット</summary>
    Public Shared Function FormatByteSize(bytes As Long) As String
        ' Negative sizes are shown as 0 KB.
        If bytes < 0 Then Return "0 KB"
        Dim mb As Double = bytes / (1024.0 * 1024.0)
        ' One MB and above shows MB only; e.g. 3,145,728 bytes gives 3.00 MB.
        If mb >= 1.0 Then
            Return String.Format(CultureInfo.InvariantCulture, "{0:F2} MB", mb)
        End If
        ' Below one MB shows KB with the MB value in brackets; e.g. 512,000 bytes gives 500.0 KB
        ' (0.49 MB), and 0 bytes gives 0.0 KB (0.00 MB).
        Dim kb As Double = bytes / 1024.0
        Return String.Format(CultureInfo.InvariantCulture, "{0:F1} KB ({1:F2} MB)", kb, mb)
    End Function
End Class
End Namespace
