' Holds a percentage and two status texts that carry the progress of the engine's download,
' extraction and placement to the UI, with no range checks.
Namespace Services
    ''' <summary>
    ''' FFmpeg エンジンの自動準備（ダウンロード・展開・配置）の進捗を UI に伝える小さなデータコンテナ。
    ''' </summary>
    Public Class EngineSetupProgress
        Public Property Percent As Integer = 0
        Public Property StatusText As String = String.Empty
        Public Property DetailText As String = String.Empty
    End Class
End Namespace
