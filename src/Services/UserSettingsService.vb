' Persists window layout and the last-used conversion choices as a small XML file under the user's
' local application data folder. It also repairs saved window bounds so that a restored window
' lands on a visible monitor. Load starts from a fresh UserAppSettings and overwrites only the
' values that exist and parse, so missing or malformed elements keep their defaults. Save writes
' every field in the invariant culture so the file reads back the same on any locale. Both methods
' pass through NormalizeSettings and swallow every error, so settings problems never block startup
' or exit.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports WebHeaderVideoOptimizer.Models

Namespace Services

Public NotInheritable Class UserSettingsService

    Private Const AppVendorFolder As String = "DALRILIN2"
    Private Const AppProductFolder As String = "WebHeaderVideoOptimizer"
    Private Const SettingsFileName As String = "user-settings.xml"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The path is recomputed on each access from the local application data folder plus vendor and
    ''' product subfolders.
    ''' </summary>
    Public Shared ReadOnly Property SettingsFilePath As String
        Get
            Dim localAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            Dim folderPath As String = Path.Combine(localAppData, AppVendorFolder, AppProductFolder)
            Return Path.Combine(folderPath, SettingsFileName)
        End Get
    End Property

    ''' <summary>
    ''' A malformed file makes XDocument.Load throw before any field is assigned, so the caller gets
    ''' pure constructor defaults. The root element's name is not checked; values are found by
    ''' element name, in any order.
    ''' </summary>
    Public Shared Function Load() As UserAppSettings
        Dim result As New UserAppSettings()
        Try
            Dim settingsPath As String = SettingsFilePath
            If Not File.Exists(settingsPath) Then
                Return result
            End If

            Dim doc As XDocument = XDocument.Load(settingsPath)
            Dim root As XElement = doc.Root
            If root Is Nothing Then
                Return result
            End If

            result.HasSavedWindowBounds = ReadBool(root, "HasSavedWindowBounds", result.HasSavedWindowBounds)
            result.WindowLeft = ReadInt(root, "WindowLeft", result.WindowLeft)
            result.WindowTop = ReadInt(root, "WindowTop", result.WindowTop)
            result.WindowWidth = ReadInt(root, "WindowWidth", result.WindowWidth)
            result.WindowHeight = ReadInt(root, "WindowHeight", result.WindowHeight)
            result.IsMaximized = ReadBool(root, "IsMaximized", result.IsMaximized)
            result.SplitterDistance = ReadInt(root, "SplitterDistance", result.SplitterDistance)
            result.LastInputDirectory = ReadString(root, "LastInputDirectory", String.Empty)
            result.LastOutputDirectory = ReadString(root, "LastOutputDirectory", String.Empty)
            result.LastTargetSizeMb = ReadDouble(root, "LastTargetSizeMb", result.LastTargetSizeMb)
            result.LastCodecIndex = ReadInt(root, "LastCodecIndex", result.LastCodecIndex)
            result.LastCropPresetIndex = ReadInt(root, "LastCropPresetIndex", result.LastCropPresetIndex)
            result.LastRemoveAudio = ReadBool(root, "LastRemoveAudio", result.LastRemoveAudio)

            NormalizeSettings(result)
        Catch
            ' 設定の読み込みに失敗してもアプリは既定値で起動する。
        End Try

        Return result
    End Function

    Public Shared Sub Save(settings As UserAppSettings)
        If settings Is Nothing Then
            Return
        End If

        Try
            ' The caller's object is normalized in place, so the caller sees the clamped values
            ' after saving.
            NormalizeSettings(settings)

            Dim settingsPath As String = SettingsFilePath
            Dim directoryPath As String = Path.GetDirectoryName(settingsPath)
            If Not String.IsNullOrEmpty(directoryPath) AndAlso Not Directory.Exists(directoryPath) Then
                Directory.CreateDirectory(directoryPath)
            End If

            ' Booleans are written as "True" or "False", which Boolean.TryParse reads back. The
            ' "0.##" format keeps at most two decimals; for example, 12.3456 is stored as "12.35"
            ' and 2.0 as "2".
            Dim doc As New XDocument(
                New XDeclaration("1.0", "utf-8", "yes"),
                New XElement("UserAppSettings",
                    New XElement("HasSavedWindowBounds", settings.HasSavedWindowBounds.ToString(CultureInfo.InvariantCulture)),
                    New XElement("WindowLeft", settings.WindowLeft.ToString(CultureInfo.InvariantCulture)),
                    New XElement("WindowTop", settings.WindowTop.ToString(CultureInfo.InvariantCulture)),
                    New XElement("WindowWidth", settings.WindowWidth.ToString(CultureInfo.InvariantCulture)),
                    New XElement("WindowHeight", settings.WindowHeight.ToString(CultureInfo.InvariantCulture)),
                    New XElement("IsMaximized", settings.IsMaximized.ToString(CultureInfo.InvariantCulture)),
                    New XElement("SplitterDistance", settings.SplitterDistance.ToString(CultureInfo.InvariantCulture)),
                    New XElement("LastInputDirectory", settings.LastInputDirectory),
                    New XElement("LastOutputDirectory", settings.LastOutputDirectory),
                    New XElement("LastTargetSizeMb", settings.LastTargetSizeMb.ToString("0.##", CultureInfo.InvariantCulture)),
                    New XElement("LastCodecIndex", settings.LastCodecIndex.ToString(CultureInfo.InvariantCulture)),
                    New XElement("LastCropPresetIndex", settings.LastCropPresetIndex.ToString(CultureInfo.InvariantCulture)),
                    New XElement("LastRemoveAudio", settings.LastRemoveAudio.ToString(CultureInfo.InvariantCulture))))

            ' The document is saved to a sibling .tmp file and copied over the real file, and the
            ' Finally block always tries to remove the .tmp file. wroteToTemp becomes True only if
            ' both the save and the copy succeed; otherwise the error is swallowed and the direct
            ' write below is used.
            Dim tempPath As String = settingsPath & ".tmp"
            Dim wroteToTemp As Boolean = False

            Try
                Using writer As New StreamWriter(tempPath, False, New UTF8Encoding(False))
                    doc.Save(writer)
                End Using
                File.Copy(tempPath, settingsPath, True)
                wroteToTemp = True
            Catch
            Finally
                Try
                    If File.Exists(tempPath) Then
                        File.Delete(tempPath)
                    End If
                Catch
                End Try
            End Try

            If Not wroteToTemp Then
                ' If this direct write also fails, the outer Catch swallows the error and nothing
                ' is saved.
                Using writer As New StreamWriter(settingsPath, False, New UTF8Encoding(False))
                    doc.Save(writer)
                End Using
            End If
        Catch
            ' 保存に失敗してもアプリ終了は妨げない。
        End Try
    End Sub

    ''' <summary>
    ''' Width and height are first raised to minimumSize and then capped to the working area of the
    ''' screen nearest the saved bounds, so a minimum larger than that area loses. The first screen
    ''' whose working area overlaps the window by at least 200x100 becomes the reference; otherwise
    ''' the window is centred on the primary screen. Example on a single 1920x1040 area:
    ''' (1500,100,800,600) overlaps by 420 wide, so left moves to 1920-800=1120; (-3000,100,800,600)
    ''' does not overlap, so it becomes (560,220).
    ''' </summary>
    Public Shared Function ClampBoundsToVisibleScreen(savedBounds As Rectangle, minimumSize As Size) As Rectangle
        Dim currentScreen As Screen = Screen.FromRectangle(savedBounds)
        If currentScreen Is Nothing Then
            currentScreen = Screen.PrimaryScreen
        End If

        Dim workingArea As Rectangle = currentScreen.WorkingArea
        Dim width As Integer = Math.Max(minimumSize.Width, savedBounds.Width)
        Dim height As Integer = Math.Max(minimumSize.Height, savedBounds.Height)

        If width > workingArea.Width Then
            width = workingArea.Width
        End If
        If height > workingArea.Height Then
            height = workingArea.Height
        End If

        Dim left As Integer = savedBounds.Left
        Dim top As Integer = savedBounds.Top

        Dim target As New Rectangle(left, top, width, height)
        Dim intersects As Boolean = False
        For Each item As Screen In Screen.AllScreens
            Dim intersection As Rectangle = Rectangle.Intersect(item.WorkingArea, target)
            If intersection.Width >= 200 AndAlso intersection.Height >= 100 Then
                intersects = True
                workingArea = item.WorkingArea
                Exit For
            End If
        Next

        If Not intersects Then
            workingArea = Screen.PrimaryScreen.WorkingArea
            left = workingArea.Left + Math.Max(0, (workingArea.Width - width) \ 2)
            top = workingArea.Top + Math.Max(0, (workingArea.Height - height) \ 2)
        Else
            ' Right and bottom are pulled in before left and top are pushed out, so a window wider
            ' than the area ends up aligned to its left edge.
            If left + width > workingArea.Right Then
                left = workingArea.Right - width
            End If
            If top + height > workingArea.Bottom Then
                top = workingArea.Bottom - height
            End If
            If left < workingArea.Left Then
                left = workingArea.Left
            End If
            If top < workingArea.Top Then
                top = workingArea.Top
            End If
        End If

        Return New Rectangle(left, top, width, height)
    End Function

    ''' <summary>
    ''' An empty element returns an empty string rather than the default; text is returned
    ''' untrimmed.
    ''' </summary>
    Private Shared Function ReadString(root As XElement, name As String, defaultValue As String) As String
        Dim node As XElement = root.Element(name)
        If node Is Nothing Then
            Return defaultValue
        End If
        Return node.Value
    End Function

    ''' <summary>
    ''' NumberStyles.Integer allows surrounding whitespace and a sign, so " -42 " parses, but "42.0"
    ''' fails and keeps the default.
    ''' </summary>
    Private Shared Function ReadInt(root As XElement, name As String, defaultValue As Integer) As Integer
        Dim node As XElement = root.Element(name)
        Dim value As Integer = 0
        If node IsNot Nothing AndAlso Integer.TryParse(node.Value, NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' NumberStyles.Float accepts a decimal point and an exponent but not a thousands separator.
    ''' "NaN" parses to Double.NaN, which NormalizeSettings then replaces with 2.0.
    ''' </summary>
    Private Shared Function ReadDouble(root As XElement, name As String, defaultValue As Double) As Double
        Dim node As XElement = root.Element(name)
        Dim value As Double = 0
        If node IsNot Nothing AndAlso Double.TryParse(node.Value, NumberStyles.Float, CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Accepts "true" or "false" in any letter case, but not "1" or "0".
    ''' </summary>
    Private Shared Function ReadBool(root As XElement, name As String, defaultValue As Boolean) As Boolean
        Dim node As XElement = root.Element(name)
        Dim value As Boolean = False
        If node IsNot Nothing AndAlso Boolean.TryParse(node.Value, value) Then
            Return value
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Out-of-range values are reset rather than clamped: a size outside 0.1 to 500 becomes 2.0,
    ''' and the codec and crop indexes fall back to 0. Window width and height are clamped instead;
    ''' for example, a width of 100 becomes 400. Window position and splitter distance are left
    ''' unchanged.
    ''' </summary>
    Private Shared Sub NormalizeSettings(settings As UserAppSettings)
        If Double.IsNaN(settings.LastTargetSizeMb) OrElse settings.LastTargetSizeMb < 0.1 OrElse settings.LastTargetSizeMb > 500.0 Then
            settings.LastTargetSizeMb = 2.0
        End If
        If settings.LastCodecIndex < 0 OrElse settings.LastCodecIndex > 1 Then
            settings.LastCodecIndex = 0
        End If
        If settings.LastCropPresetIndex < 0 OrElse settings.LastCropPresetIndex > 4 Then
            settings.LastCropPresetIndex = 0
        End If
        settings.WindowWidth = Math.Max(400, Math.Min(20000, settings.WindowWidth))
        settings.WindowHeight = Math.Max(300, Math.Min(20000, settings.WindowHeight))
        If settings.LastInputDirectory Is Nothing Then settings.LastInputDirectory = String.Empty
        If settings.LastOutputDirectory Is Nothing Then settings.LastOutputDirectory = String.Empty
    End Sub

End Class

End Namespace
