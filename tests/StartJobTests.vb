Imports System.Globalization

Public Class StartJobTests
    <Fact>
    Public Sub MainFormRestoresSavedChoicesAndWritesThemBackOnClose()
        ' Redirects XDG_DATA_HOME to a fresh temporary folder, so the settings file written below
        ' exists only for this test.
        UseTemporarySettingsFolder()
        Dim settingsPath = UserSettingsService.SettingsFilePath
        Directory.CreateDirectory(Path.GetDirectoryName(settingsPath))
        File.WriteAllText(settingsPath,
            "<UserAppSettings><HasSavedWindowBounds>True</HasSavedWindowBounds><WindowLeft>20</WindowLeft><WindowTop>20</WindowTop>" &
            "<WindowWidth>1000</WindowWidth><WindowHeight>700</WindowHeight><LastTargetSizeMb>1</LastTargetSizeMb>" &
            "<LastCropPresetIndex>2</LastCropPresetIndex></UserAppSettings>")

        ' Forms must be built on the shared message-pumping thread; Run blocks until the body
        ' finishes and rethrows any assertion failure.
        UiThread.Run(Sub()
                         Using form As New MainForm()
                             form.Show()
                             Application.DoEvents()
                             Assert.Equal(1D, form.spnTargetMb.Value)
                             ' The file stores no size-preset index, so the form must derive index
                             ' 1 from LastTargetSizeMb 1.
                             Assert.Equal(1, form.cmbSizePreset.SelectedIndex)
                             Assert.Equal(2, form.cmbCropPreset.SelectedIndex)
                             Assert.Equal(New Size(1000, 700), form.Size)

                             form.cmbSizePreset.SelectedIndex = 0
                             form.cmbCropPreset.SelectedIndex = 3
                             form.Size = New Size(1040, 720)
                             form.Close()
                             ' Pumps messages so the closing handlers write the settings before
                             ' disposal.
                             Application.DoEvents()
                         End Using
                     End Sub)

        ' Run has returned, so the save has finished.
        Dim saved = XDocument.Load(settingsPath).Root
        Assert.Equal("0.5", saved.Element("LastTargetSizeMb").Value)
        Assert.Equal("3", saved.Element("LastCropPresetIndex").Value)
        Assert.Equal("1040", saved.Element("WindowWidth").Value)
        Assert.Equal("720", saved.Element("WindowHeight").Value)
    End Sub
End Class
