' Keys for the SVG icons the UI can request, each with an explicit value from 0 to 26; several
' come as pairs, such as a white or on-dark variant beside the standard icon.
Namespace Services
    ''' <summary>
    ''' UI 用 SVG アイコンを識別するキー
    ''' </summary>
    Public Enum SvgIconKey
        AppLogo = 0
        OpenVideo = 1
        SaveDestination = 2
        StartConvert = 3
        StartConvertWhite = 4
        CancelConvert = 5
        CopyCode = 6
        CopyCodeWhite = 7
        CopyPath = 8
        OpenFolder = 9
        PlayVideo = 10
        OpenImage = 11
        RefreshPreview = 12
        ResetSettings = 13
        ClearItem = 14
        FfmpegOk = 15
        FfmpegWarn = 16
        CheckUpdate = 17
        OfficialSite = 18
        OfficialSiteOnDark = 19
        InfoAbout = 20
        SelectAll = 21
        SaveLog = 22
        ExitApp = 23
        OnlineManual = 24
        DetailedSettings = 25
        ConversionLog = 26
    End Enum
End Namespace
