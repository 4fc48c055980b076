' Carries one snapshot of conversion progress (phase name, overall percentage, processed and total
' output seconds, estimated remaining time and the latest log line) and turns the remaining time
' into a display string.
Imports System.Globalization

Namespace Models
''' <summary>
''' 変換中の進捗情報。UI 表示とログパネルへの反映に使う。
''' </summary>
Public Class ConvertProgressInfo
    ''' <summary>現在のフェーズ表示名。</summary>
    Public Property PhaseTitle As String = String.Empty

    ''' <summary>全体進捗（0～100）。</summary>
    Public Property OverallPercent As Integer = 0

    ''' <summary>処理済み秒数。</summary>
    Public Property ProcessedSec As Double = 0

    ''' <summary>出力動画総秒数（トリム後の長さ）。</summary>
    Public Property TotalOutputSec As Double = 0

    ''' <summary>推定残り時間（取れない場合は Nothing）。</summary>
    Public Property EstimatedRemaining As TimeSpan? = Nothing

    ''' <summary>直前に追加されたログ行（ログパネル表示用）。</summary>
    Public Property LogLine As String = String.Empty

    ''' <summary>残り時間表示用テキスト。</summary>
    Public ReadOnly Property FormattedRemainingText As String
        Get
            ' With no estimate yet, a calculating message is shown instead of a time.
            If Not EstimatedRemaining.HasValue Then
                Return "残り時間 計算中..."
            End If
            Dim span As TimeSpan = EstimatedRemaining.Value
            ' Anything under one second counts as nearly done, so a 0.4 s remainder never shows as
            ' 00:00.
            If span.TotalSeconds < 1 Then
                Return "まもなく完了"
            ElseIf span.TotalMinutes >= 60 Then
                ' From 60 minutes up, hours and minutes are shown and seconds dropped; e.g. 1 h 5
                ' min 30 s gives 1時間05分.
                Return String.Format(CultureInfo.InvariantCulture, "残り約 {0}時間{1:D2}分", CInt(Math.Floor(span.TotalHours)), span.Minutes)
            Else
                ' Otherwise total minutes and seconds, e.g. 125 s gives 02:05; TotalMinutes is
                ' floored so a partial minute never rounds up.
                Return String.Format(CultureInfo.InvariantCulture, "残り約 {0:D2}:{1:D2}", CInt(Math.Floor(span.TotalMinutes)), span.Seconds)
            End If
        End Get
    End Property
End Class
End Namespace
