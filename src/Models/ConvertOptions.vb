' Holds the settings for one WebM conversion: input and output paths, target size, codec, crop
' preset with vertical offset, trim range, audio removal and loop crossfade length. The poster
' path is not stored but derived from the output path each time it is read, so changing
' OutputWebmPath also moves the poster. Clone copies each settable property into a new instance,
' so a caller can adjust the copy without touching the original.
Namespace Models
''' <summary>
''' WebM 変換実行時の設定。
'''
''' デフォルト値：
'''   目標容量 2.0 MB / VP9 / 外枠原寸 / 縦位置中央 / 音声削除 / ループ擬似調整なし
''' </summary>
Public Class ConvertOptions
    ''' <summary>元ファイルの絶対パス</summary>
    Public Property InputFilePath As String = String.Empty

    ''' <summary>出力 WebM ファイルの絶対パス</summary>
    Public Property OutputWebmPath As String = String.Empty

    ''' <summary>目標容量（MB）</summary>
    Public Property TargetSizeMb As Double = 2.0

    ''' <summary>使用する映像コーデック</summary>
    Public Property Codec As VideoCodecType = VideoCodecType.Vp9

    ''' <summary>外枠（クロッププリセット）</summary>
    Public Property CropPreset As CropPresetType = CropPresetType.Original

    ''' <summary>縦方向オフセット（0 = 上端寄せ / 50 = 中央 / 100 = 下端寄せ）</summary>
    Public Property VerticalOffsetPercent As Integer = 50

    ''' <summary>開始トリム秒（0 = 先頭から）</summary>
    Public Property TrimStartSec As Double = 0

    ''' <summary>終了トリム秒（0 = 末尾まで）</summary>
    Public Property TrimEndSec As Double = 0

    ''' <summary>音声を削除する（既定 true）</summary>
    Public Property RemoveAudio As Boolean = True

    ''' <summary>ループ擬似用フェード秒数（0 = 適用しない）</summary>
    Public Property LoopCrossfadeSec As Double = 0

    ''' <summary>対応するポスター WebP ファイルのパス（出力 WebM と同名、.webp 拡張子）</summary>
    Public ReadOnly Property OutputPosterWebpPath As String
        Get
            ' A blank or whitespace-only output path gives an empty poster path instead of being
            ' passed to Path.ChangeExtension.
            If String.IsNullOrWhiteSpace(OutputWebmPath) Then Return String.Empty
            ' Only the last extension is replaced, e.g. out\hero.webm becomes out\hero.webp; a
            ' path with no extension gets .webp appended.
            Return System.IO.Path.ChangeExtension(OutputWebmPath, ".webp")
        End Get
    End Property

    ''' <summary>シャロー複製</summary>
    Public Function Clone() As ConvertOptions
        ' The read-only poster path is not copied because it is recomputed from OutputWebmPath;
        ' any settable property not listed here keeps its default in the clone.
        Return New ConvertOptions() With {
            .InputFilePath = Me.InputFilePath,
            .OutputWebmPath = Me.OutputWebmPath,
            .TargetSizeMb = Me.TargetSizeMb,
            .Codec = Me.Codec,
            .CropPreset = Me.CropPreset,
            .VerticalOffsetPercent = Me.VerticalOffsetPercent,
            .TrimStartSec = Me.TrimStartSec,
            .TrimEndSec = Me.TrimEndSec,
            .RemoveAudio = Me.RemoveAudio,
            .LoopCrossfadeSec = Me.LoopCrossfadeSec
        }
    End Function
End Class
End Namespace
