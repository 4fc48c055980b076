' Records the outcome of one WebM conversion: output paths, source and output byte sizes, applied
' target size, duration, bitrate, dimensions and generated HTML. Derived properties compute the
' output size in MB, the percentage saved against the source, whether the output fits the target,
' and a summary string that formats both sizes through VideoSourceInfo.FormatByteSize.
Imports System.Globalization

Namespace Models
''' <summary>
''' WebM 変換の実行結果を保持する値オブジェクト。
''' 成功時のサマリー表示・ログパネル・HTML コード出力に使う。
''' </summary>
Public Class ConvertResult
    ''' <summary>WebM 出力パス</summary>
    Public Property OutputWebmPath As String = String.Empty

    ''' <summary>対応する WebP ポスターパス</summary>
    Public Property OutputPosterWebpPath As String = String.Empty

    ''' <summary>元動画のファイルサイズ（バイト）</summary>
    Public Property SourceSizeBytes As Long = 0

    ''' <summary>出力 WebM のファイルサイズ（バイト）</summary>
    Public Property OutputWebmBytes As Long = 0

    ''' <summary>ポスター WebP のファイルサイズ（バイト）</summary>
    Public Property OutputPosterBytes As Long = 0

    ''' <summary>実際に適用した目標容量（MB）</summary>
    Public Property TargetSizeMb As Double = 0

    ''' <summary>出力動画の秒数（トリム・ループ適用後）</summary>
    Public Property OutputDurationSec As Double = 0

    ''' <summary>映像ビットレート（kbps、適用結果の記録用）</summary>
    Public Property AppliedVideoKbps As Integer = 0

    ''' <summary>出力横幅（px）</summary>
    Public Property OutputWidth As Integer = 0

    ''' <summary>出力縦幅（px）</summary>
    Public Property OutputHeight As Integer = 0

    ''' <summary>生成した HTML コード（WebM video セット + WebP img セット）</summary>
    Public Property HtmlCode As String = String.Empty

    ''' <summary>WebM 出力のサイズ（MB）</summary>
    Public ReadOnly Property OutputWebmMb As Double
        Get
            ' Uses binary megabytes (1,048,576 bytes), the same unit as FormatByteSize and
            ' IsWithinTarget.
            Return OutputWebmBytes / (1024.0 * 1024.0)
        End Get
    End Property

    ''' <summary>軽量化率（%、0～100 単位の割合）</summary>
    Public ReadOnly Property ReductionPercent As Double
        Get
            ' A zero or negative source size returns 0 so the division below never divides by
            ' zero.
            If SourceSizeBytes <= 0 Then Return 0
            ' Example: a 10 MB source and a 2.5 MB output give (1 − 0.25) × 100 = 75; an output
            ' larger than the source gives a negative value.
            Return (1.0 - (OutputWebmBytes / SourceSizeBytes)) * 100.0
        End Get
    End Property

    ''' <summary>目標容量に収まったかどうか</summary>
    Public ReadOnly Property IsWithinTarget As Boolean
        Get
            ' The MB target is converted to bytes with CLng, which rounds to the nearest whole
            ' byte; 2.0 MB gives 2,097,152 bytes, and an output of exactly that size still counts
            ' as within target.
            Dim targetBytes As Long = CLng(TargetSizeMb * 1024.0 * 1024.0)
            Return OutputWebmBytes <= targetBytes
        End Get
    End Property

    ''' <summary>"元 → 出力（X.X% 軽量化）" 形式の表示文字列</summary>
    Public ReadOnly Property ComparisonSummaryText As String
        Get
            Dim srcLabel As String = VideoSourceInfo.FormatByteSize(SourceSizeBytes)
            Dim outLabel As String = VideoSourceInfo.FormatByteSize(OutputWebmBytes)
            Dim reduction As Double = ReductionPercent
            ' When the output is larger than the source, the reduction part is left out rather
            ' than showing a negative percentage.
            If reduction >= 0 Then
                Return String.Format(CultureInfo.InvariantCulture, "{0} → {1}（{2:F1}% 軽量化）", srcLabel, outLabel, reduction)
            End If
            Return String.Format(CultureInfo.InvariantCulture, "{0} → {1}", srcLabel, outLabel)
        End Get
    End Property
End Class
End Namespace
