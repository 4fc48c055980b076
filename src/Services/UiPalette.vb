' Collects the application's shared constants: the full and short display names, web addresses for
' the site, latest-version page and online manual, the status bar credit text, and the colors used
' across the UI. Colors are grouped into base surfaces, accents, text shades, status sets for
' info, error, warning and success, and a dark canvas group. The private constructor keeps the
' class from being instantiated, so members are reached through the class name.
Namespace Services
''' <summary>
''' UI 全体で使う色・レイアウト定数。
''' </summary>
Public NotInheritable Class UiPalette
    Public Const AppOfficialName As String = "ヘッダー動画 目標容量WebM変換スタジオ by WELDALIA"
    Public Const AppShortName As String = "ヘッダー動画 目標容量WebM変換スタジオ"
    Public Const OfficialSiteUrl As String = "https://video-tools.example/"
    Public Const LatestVersionUrl As String = "https://video-tools.example/freesoft/"
    Public Const OnlineManualUrl As String = "https://video-tools.example/help/web-header-video.html"
    Public Const StatusBarCreditCaption As String = "提供：HP作成ソフト WELDALIA（https://video-tools.example/）"

    ''' <summary>
    ''' Light neutrals for the window background, card surfaces and default borders.
    ''' </summary>
    Public Shared ReadOnly BaseBackground As Color = Color.FromArgb(248, 250, 252)
    Public Shared ReadOnly SurfaceCard As Color = Color.FromArgb(255, 255, 255)
    Public Shared ReadOnly BorderDefault As Color = Color.FromArgb(226, 232, 240)

    Public Shared ReadOnly MainNavy As Color = Color.FromArgb(27, 58, 92)
    Public Shared ReadOnly AccentBlue As Color = Color.FromArgb(37, 99, 235)
    Public Shared ReadOnly AccentTeal As Color = Color.FromArgb(13, 148, 136)

    ''' <summary>
    ''' Text colors ordered from darkest to lightest.
    ''' </summary>
    Public Shared ReadOnly TextPrimary As Color = Color.FromArgb(15, 23, 42)
    Public Shared ReadOnly TextSecondary As Color = Color.FromArgb(51, 65, 85)
    Public Shared ReadOnly TextMuted As Color = Color.FromArgb(71, 85, 105)

    ''' <summary>
    ''' Each status pairs a pale background with a mid-tone border; error, warning and success also
    ''' have a dark text color, while info has only background and border.
    ''' </summary>
    Public Shared ReadOnly InfoBackground As Color = Color.FromArgb(239, 246, 255)
    Public Shared ReadOnly InfoBorder As Color = Color.FromArgb(191, 219, 254)
    Public Shared ReadOnly ErrorText As Color = Color.FromArgb(185, 28, 28)
    Public Shared ReadOnly ErrorBackground As Color = Color.FromArgb(254, 242, 242)
    Public Shared ReadOnly ErrorBorder As Color = Color.FromArgb(254, 202, 202)
    Public Shared ReadOnly WarningText As Color = Color.FromArgb(146, 64, 14)
    Public Shared ReadOnly WarningBackground As Color = Color.FromArgb(255, 251, 235)
    Public Shared ReadOnly WarningBorder As Color = Color.FromArgb(253, 230, 138)
    Public Shared ReadOnly SuccessText As Color = Color.FromArgb(17, 94, 89)
    Public Shared ReadOnly SuccessBackground As Color = Color.FromArgb(240, 253, 250)
    Public Shared ReadOnly SuccessBorder As Color = Color.FromArgb(153, 246, 228)

    Public Shared ReadOnly DarkCanvas As Color = Color.FromArgb(15, 23, 42)
    ''' <summary>
    ''' The only color with an alpha channel: 100 of 255, about 39% opaque, so the guide line lets
    ''' the dark canvas show through.
    ''' </summary>
    Public Shared ReadOnly DarkCanvasBorderGuide As Color = Color.FromArgb(100, 148, 163, 184)
    Public Shared ReadOnly DarkCanvasText As Color = Color.FromArgb(203, 213, 225)
    Public Shared ReadOnly DarkLogText As Color = Color.FromArgb(226, 232, 240)

    Private Sub New()
    End Sub
End Class
End Namespace
