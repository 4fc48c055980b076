' Drives the main window's surroundings: icons, context menus, which commands are enabled, status
' bar output, saved settings and splitter layout, file drag and drop, setup of the video
' conversion engine, clearing a loaded video, and the size and crop option handlers. Most handlers
' follow the same order: update the state fields, call UpdateUiCalculations, then call
' SyncActionEnabledStates so menus and buttons match the new state. The _suppressOptionEvents flag
' is shared by every option handler. Code that sets several controls at once raises it so the
' handlers return early instead of recalculating on each change. Output paths come first from
' _lastResult and otherwise from _outputWebmPath.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Gives each bar item its SVG icon at 16 px. The status bar credit item uses 14 px. Menu and
    ''' toolbar copies of one command get the same icon key so they look the same.
    ''' </summary>
    Private Sub ApplySvgIcons()
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiFileOpen, Services.SvgIconKey.OpenVideo, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiBrowseOutput, Services.SvgIconKey.SaveDestination, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiOpenOutputFolder, Services.SvgIconKey.OpenFolder, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiPlayOutputVideo, Services.SvgIconKey.PlayVideo, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiOpenPosterImage, Services.SvgIconKey.OpenImage, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiExit, Services.SvgIconKey.ExitApp, 16)

        Services.SvgIconProvider.ApplyToBarItem(Me.bbiStartConvert, Services.SvgIconKey.StartConvert, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiCancelConvert, Services.SvgIconKey.CancelConvert, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiCopyHtml, Services.SvgIconKey.CopyCode, 16)

        Services.SvgIconProvider.ApplyToBarItem(Me.bbiRefreshPreview, Services.SvgIconKey.RefreshPreview, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiOpenSettings, Services.SvgIconKey.DetailedSettings, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiShowLog, Services.SvgIconKey.ConversionLog, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiResetSettings, Services.SvgIconKey.ResetSettings, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiClearSource, Services.SvgIconKey.ClearItem, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiEngineSetup, Services.SvgIconKey.FfmpegOk, 16)

        Services.SvgIconProvider.ApplyToBarItem(Me.bbiToolbarLog, Services.SvgIconKey.ConversionLog, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiToolbarSettings, Services.SvgIconKey.DetailedSettings, 16)

        Services.SvgIconProvider.ApplyToBarItem(Me.bbiOnlineManual, Services.SvgIconKey.OnlineManual, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiToolbarOnlineManual, Services.SvgIconKey.OnlineManual, 16)

        Services.SvgIconProvider.ApplyToBarItem(Me.bbiCheckUpdate, Services.SvgIconKey.CheckUpdate, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiToolbarCheckUpdate, Services.SvgIconKey.CheckUpdate, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiOpenOfficialSite, Services.SvgIconKey.OfficialSite, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiAbout, Services.SvgIconKey.InfoAbout, 16)

        Services.SvgIconProvider.ApplyToBarItem(Me.bbiStatusCredit, Services.SvgIconKey.OfficialSite, 14)

        Services.SvgIconProvider.ApplyToBarItem(Me.bbiPlaySourceVideo, Services.SvgIconKey.PlayVideo, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiRevealSourceFolder, Services.SvgIconKey.OpenFolder, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiCopySourcePath, Services.SvgIconKey.CopyPath, 16)

        Services.SvgIconProvider.ApplyToBarItem(Me.bbiResetCrop, Services.SvgIconKey.ResetSettings, 16)

        Services.SvgIconProvider.ApplyToBarItem(Me.bbiCopyHtmlSelected, Services.SvgIconKey.CopyCode, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiSelectAllHtml, Services.SvgIconKey.SelectAll, 16)

        Services.SvgIconProvider.ApplyToBarItem(Me.bbiCopyOutputWebmPath, Services.SvgIconKey.CopyPath, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiCopyOutputPosterPath, Services.SvgIconKey.CopyPath, 16)
        Services.SvgIconProvider.ApplyToBarItem(Me.bbiCopyComparisonText, Services.SvgIconKey.CopyPath, 16)
    End Sub

    ''' <summary>
    ''' Links the plain controls to their bar manager popup menus. The memo and the text edit have
    ''' built-in edit menus, so they are hooked through BeforeShowMenu instead.
    ''' </summary>
    Private Sub InitializeContextMenus()
        barManagerMain.SetPopupContextMenu(picPreview, pmPreview)
        barManagerMain.SetPopupContextMenu(lblResultComparison, pmHtmlResult)
        barManagerMain.SetPopupContextMenu(lblSourceSummary, pmInputFile)

        AddHandler memoHtmlCode.Properties.BeforeShowMenu, AddressOf MemoHtmlCode_BeforeShowMenu
        AddHandler txtInputPath.Properties.BeforeShowMenu, AddressOf TxtInputPath_BeforeShowMenu
    End Sub

    ''' <summary>
    ''' Clears the memo's built-in edit menu and shows pmHtmlResult at the cursor in its place.
    ''' Enabled states are refreshed first, so copy items reflect the current text and selection.
    ''' </summary>
    Private Sub MemoHtmlCode_BeforeShowMenu(sender As Object, e As DevExpress.XtraEditors.Controls.BeforeShowMenuEventArgs)
        Dim editMenu = e.Menu
        If editMenu IsNot Nothing Then
            editMenu.Items.Clear()
        End If

        SyncActionEnabledStates()
        pmHtmlResult.ShowPopup(barManagerMain, MousePosition)
    End Sub

    ''' <summary>
    ''' Works the same way for the input path box: the built-in edit menu is emptied and pmInputFile
    ''' is shown with freshly computed enabled states.
    ''' </summary>
    Private Sub TxtInputPath_BeforeShowMenu(sender As Object, e As DevExpress.XtraEditors.Controls.BeforeShowMenuEventArgs)
        Dim editMenu = e.Menu
        If editMenu IsNot Nothing Then
            editMenu.Items.Clear()
        End If

        SyncActionEnabledStates()
        pmInputFile.ShowPopup(barManagerMain, MousePosition)
    End Sub

    ''' <summary>
    ''' Runs before the three bar manager popups open, so their items never show enabled states left
    ''' over from an earlier file or conversion.
    ''' </summary>
    Private Sub PopupMenus_BeforePopup(sender As Object, e As CancelEventArgs) Handles pmPreview.BeforePopup, pmHtmlResult.BeforePopup, pmInputFile.BeforePopup
        SyncActionEnabledStates()
    End Sub

    ''' <summary>
    ''' Works out every command's enabled state from the current state in one pass. File checks hit
    ''' the disk on each call, so a file deleted outside the app disables its items the next time a
    ''' menu opens. While _isConverting is set, every input and settings command is off and only
    ''' cancel is on. Result commands depend only on whether the output files exist.
    ''' </summary>
    Private Sub SyncActionEnabledStates()
        Dim hasSource = _currentSource IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_currentSource.FilePath)
        Dim sourceExists = hasSource AndAlso System.IO.File.Exists(_currentSource.FilePath)
        Dim outputWebmPath = Me.GetCurrentOutputWebmPath()
        Dim outputPosterPath = Me.GetCurrentOutputPosterPath()
        Dim hasOutputWebm = Not String.IsNullOrWhiteSpace(outputWebmPath) AndAlso System.IO.File.Exists(outputWebmPath)
        Dim hasOutputPoster = Not String.IsNullOrWhiteSpace(outputPosterPath) AndAlso System.IO.File.Exists(outputPosterPath)
        Dim hasHtml = Not String.IsNullOrWhiteSpace(memoHtmlCode.Text)

        bbiFileOpen.Enabled = Not _isConverting
        bbiBrowseOutput.Enabled = If(_isConverting, False, hasSource)
        bbiStartConvert.Enabled = If(_isConverting, False, hasSource)
        ' The start button keeps its custom text color only when it is actually clickable, so a
        ' disabled start does not look highlighted.
        bbiStartConvert.ItemAppearance.Normal.Options.UseForeColor = If(_isConverting, False, hasSource)
        bbiCancelConvert.Enabled = _isConverting
        bbiOpenSettings.Enabled = Not _isConverting
        bbiToolbarSettings.Enabled = Not _isConverting
        bbiEngineSetup.Enabled = Not _isConverting
        bbiResetSettings.Enabled = Not _isConverting
        ' Reset crop is offered only when something differs from the state tested here: a crop
        ' preset other than index 0, or a vertical offset other than 50.
        bbiResetCrop.Enabled = Not _isConverting AndAlso (cmbCropPreset.SelectedIndex > 0 OrElse trkVerticalOffset.Value <> 50)
        bbiClearSource.Enabled = If(_isConverting, False, hasSource)
        bbiRefreshPreview.Enabled = If(_isConverting, False, sourceExists)

        bbiCopyHtml.Enabled = hasHtml
        bbiCopyHtmlSelected.Enabled = memoHtmlCode.SelectionLength > 0
        bbiSelectAllHtml.Enabled = hasHtml
        bbiOpenOutputFolder.Enabled = hasOutputWebm
        bbiPlayOutputVideo.Enabled = hasOutputWebm
        bbiOpenPosterImage.Enabled = hasOutputPoster
        bbiCopyOutputWebmPath.Enabled = hasOutputWebm
        bbiCopyOutputPosterPath.Enabled = hasOutputPoster
        bbiCopyComparisonText.Enabled = (_lastResult IsNot Nothing)

        bbiPlaySourceVideo.Enabled = sourceExists
        bbiRevealSourceFolder.Enabled = sourceExists
        bbiCopySourcePath.Enabled = hasSource

        ' The target size spinner accepts typing only for the custom size preset, matching the
        ' rule used in cmbSizePreset_SelectedIndexChanged.
        spnTargetMb.Enabled = Not _isConverting AndAlso cmbSizePreset.SelectedIndex = CustomSizePresetIndex
    End Sub

    ''' <summary>
    ''' The path reported by a finished conversion wins over the path the user has typed, because
    ''' the actual output may differ from the request.
    ''' </summary>
    Private Function GetCurrentOutputWebmPath() As String
        If _lastResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_lastResult.OutputWebmPath) Then
            Return _lastResult.OutputWebmPath
        End If

        Return NormalizeOutputPath(_outputWebmPath)
    End Function

    ''' <summary>
    ''' With no recorded poster path, the poster is assumed to sit next to the WebM with the same
    ''' name. For example, C:\out\clip.webm gives C:\out\clip.webp. A path that Path.ChangeExtension
    ''' rejects yields an empty string, which callers treat as "no poster".
    ''' </summary>
    Private Function GetCurrentOutputPosterPath() As String
        If _lastResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_lastResult.OutputPosterWebpPath) Then
            Return _lastResult.OutputPosterWebpPath
        End If

        Dim webmPath = NormalizeOutputPath(_outputWebmPath)
        If String.IsNullOrWhiteSpace(webmPath) Then
            Return String.Empty
        End If

        Try
            Return System.IO.Path.ChangeExtension(webmPath, ".webp")
        Catch ex As ArgumentException
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Strips whitespace, then any surrounding double quotes, then whitespace again, so a pasted
    ''' value such as " "C:\my clip.webm" " becomes C:\my clip.webm. Null or blank input gives an
    ''' empty string.
    ''' </summary>
    Private Shared Function NormalizeOutputPath(raw As String) As String
        If String.IsNullOrWhiteSpace(raw) Then
            Return String.Empty
        End If

        Return raw.Trim().Trim(""""c).Trim()
    End Function

    ''' <summary>
    ''' Returns silently after the form is disposed, so late callbacks cannot touch controls that
    ''' are gone.
    ''' </summary>
    Private Sub SetStatusBarMessage(message As String)
        If bsiStatusMessage Is Nothing OrElse Me.IsDisposed Then
            Return
        End If

        bsiStatusMessage.Caption = message
    End Sub

    Private Sub SetStatusProgress(percent As Integer)
        If beiStatusProgress Is Nothing OrElse Me.IsDisposed Then
            Return
        End If

        ' Keeps the progress bar within 0 to 100: 130 shows as 100 and -5 shows as 0.
        Dim clamped = Math.Max(0, Math.Min(100, percent))
        beiStatusProgress.EditValue = clamped
    End Sub

    ''' <summary>
    ''' Restores the window position with a 980x760 fallback size, scales the left pane limits for
    ''' the current DPI, then fills the option controls from _userSettings without firing their
    ''' change handlers.
    ''' </summary>
    Private Sub ApplySavedSettingsAndWindowBounds()
        Services.FormLocationHelper.ApplyMainFormLocation(Me, _userSettings, New System.Drawing.Size(980, 760))

        ' The ratio never drops below 1, so screens below 96 DPI keep the logical sizes. At 144
        ' DPI the ratio is 1.5, so a logical width of 300 would become 450 px.
        Dim dpiRatio As Single = Math.Max(1.0F, Me.DeviceDpi / 96.0F)
        Dim minLeftWidthPx As Integer = CInt(LeftPaneMinWidthLogical * dpiRatio)
        Dim maxLeftWidthPx As Integer = CInt(LeftPaneMaxWidthLogical * dpiRatio)
        Dim defaultSplitterPx As Integer = CInt(LeftPaneDefaultWidthLogical * dpiRatio)
        splitMain.Panel1MinSize = minLeftWidthPx
        lcLeft.MaximumSize = New System.Drawing.Size(maxLeftWidthPx, 0)
        ' The splitter may not pass the scaled maximum or the point where the right panel would
        ' fall below its minimum width.
        Dim maxSplitterDistance As Integer = Math.Min(maxLeftWidthPx, splitMain.ClientSize.Width - splitMain.Panel2MinSize - splitMain.SplitterWidth)

        ' If the window is too narrow for even the minimum left width, the splitter is left alone
        ' rather than set to a value outside its allowed range.
        If maxSplitterDistance >= minLeftWidthPx Then
            ' A saved distance is used only when saved window bounds exist and the distance meets
            ' the current minimum. It is still clamped into range, because the DPI or window width
            ' may have changed since it was saved.
            If _userSettings.HasSavedWindowBounds AndAlso _userSettings.SplitterDistance >= minLeftWidthPx Then
                splitMain.SplitterDistance = Math.Max(minLeftWidthPx, Math.Min(maxSplitterDistance, _userSettings.SplitterDistance))
            Else
                ' 保存された幅が無い場合は、既定値を設定
                splitMain.SplitterDistance = Math.Max(minLeftWidthPx, Math.Min(maxSplitterDistance, defaultSplitterPx))
            End If
        End If

        ' Handlers are suppressed while several linked controls change together. Their side
        ' effects, such as enabling the offset slider, are therefore applied by hand below.
        _suppressOptionEvents = True
        Try
            ' Rounds to two decimals, then clamps to 0.1 to 500 MB. For example, 1.234 loads as
            ' 1.23, 0 as 0.1 and 900 as 500.
            Dim clampedTarget As Decimal = CDec(Math.Max(0.1, Math.Min(500.0, Math.Round(_userSettings.LastTargetSizeMb, 2))))
            spnTargetMb.Value = clampedTarget
            SyncSizePresetComboFromValue(Convert.ToDouble(clampedTarget))
            spnTargetMb.Enabled = (cmbSizePreset.SelectedIndex = CustomSizePresetIndex)
            ' Only index 1 means AV1. Any other stored value, including one that is corrupt, falls
            ' back to VP9.
            _selectedCodec = If(_userSettings.LastCodecIndex = 1, Models.VideoCodecType.Av1, Models.VideoCodecType.Vp9)

            ' An out-of-range stored crop index is ignored, and the combo keeps its designer
            ' default.
            If _userSettings.LastCropPresetIndex >= 0 AndAlso _userSettings.LastCropPresetIndex < cmbCropPreset.Properties.Items.Count Then
                cmbCropPreset.SelectedIndex = _userSettings.LastCropPresetIndex
                trkVerticalOffset.Enabled = (cmbCropPreset.SelectedIndex > 0)
            End If

            _removeAudio = _userSettings.LastRemoveAudio
        Finally
            _suppressOptionEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Writes the current layout and options back into _userSettings and saves them. It creates a
    ''' default settings object first if none was loaded, so the save can still run.
    ''' </summary>
    Private Sub SaveCurrentUserSettings()
        If _userSettings Is Nothing Then
            _userSettings = New Models.UserAppSettings()
        End If

        Try
            Services.FormLocationHelper.SaveMainFormLocation(Me, _userSettings)

            ' The splitter width is stored only when it meets the current minimum, so a collapsed
            ' or unset splitter does not overwrite a good saved value.
            If splitMain IsNot Nothing AndAlso splitMain.SplitterDistance >= splitMain.Panel1MinSize Then
                _userSettings.SplitterDistance = splitMain.SplitterDistance
            End If

            _userSettings.LastTargetSizeMb = Math.Round(Convert.ToDouble(spnTargetMb.Value), 2)
            ' Stores the codec with the same mapping that loading reads back: AV1 is 1 and
            ' everything else is 0.
            _userSettings.LastCodecIndex = If(_selectedCodec = Models.VideoCodecType.Av1, 1, 0)
            _userSettings.LastCropPresetIndex = cmbCropPreset.SelectedIndex
            _userSettings.LastRemoveAudio = _removeAudio

            Services.UserSettingsService.Save(_userSettings)
        Catch
            ' 設定保存の失敗は致命的ではないため、ここでは無視して処理を継続します。
        End Try
    End Sub

    ''' <summary>
    ''' Saves the folder of a chosen input file right away, so the next open dialog can start there.
    ''' Empty paths and folders that no longer exist are skipped.
    ''' </summary>
    Private Sub RememberInputDirectory(filePath As String)
        If String.IsNullOrWhiteSpace(filePath) Then
            Return
        End If

        Dim directory = System.IO.Path.GetDirectoryName(filePath)
        If String.IsNullOrEmpty(directory) OrElse Not System.IO.Directory.Exists(directory) Then
            Return
        End If

        _userSettings.LastInputDirectory = directory
        Services.UserSettingsService.Save(_userSettings)
    End Sub

    ''' <summary>
    ''' Does the same for the output location, updating LastOutputDirectory.
    ''' </summary>
    Private Sub RememberOutputDirectory(filePath As String)
        If String.IsNullOrWhiteSpace(filePath) Then
            Return
        End If

        Dim directory = System.IO.Path.GetDirectoryName(filePath)
        If String.IsNullOrEmpty(directory) OrElse Not System.IO.Directory.Exists(directory) Then
            Return
        End If

        _userSettings.LastOutputDirectory = directory
        Services.UserSettingsService.Save(_userSettings)
    End Sub

    ''' <summary>
    ''' Recomputes the DPI-scaled pane limits with the same formula as startup. A property is
    ''' assigned only when its value has changed, which avoids layout passes that do nothing.
    ''' </summary>
    Private Sub AdjustResponsiveDpiLayout()
        If Me.IsDisposed Then
            Return
        End If

        Dim dpiRatio As Single = Math.Max(1.0F, Me.DeviceDpi / 96.0F)
        Dim minLeftWidthPx As Integer = CInt(LeftPaneMinWidthLogical * dpiRatio)
        Dim maxLeftWidthPx As Integer = CInt(LeftPaneMaxWidthLogical * dpiRatio)

        If splitMain.Panel1MinSize <> minLeftWidthPx Then
            splitMain.Panel1MinSize = minLeftWidthPx
        End If

        If lcLeft.MaximumSize.Width <> maxLeftWidthPx Then
            lcLeft.MaximumSize = New System.Drawing.Size(maxLeftWidthPx, 0)
        End If

        Dim maxSplitterDistance As Integer = Math.Min(maxLeftWidthPx, splitMain.ClientSize.Width - splitMain.Panel2MinSize - splitMain.SplitterWidth)
        ' Pulls the splitter back inside the minimum and maximum widths after a DPI or size
        ' change. When the window is too narrow for the minimum, it is left as it is.
        If maxSplitterDistance >= minLeftWidthPx Then
            If splitMain.SplitterDistance > maxSplitterDistance Then
                splitMain.SplitterDistance = maxSplitterDistance
            ElseIf splitMain.SplitterDistance < minLeftWidthPx Then
                splitMain.SplitterDistance = minLeftWidthPx
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps a size in MB to its preset: 0.5, 1, 2 and 3 MB select indexes 0 to 3, and any other
    ''' value selects the custom preset. Rounding first means 2.004 selects index 2, while 2.5 goes
    ''' to custom. Setting SelectedIndex raises cmbSizePreset_SelectedIndexChanged unless the caller
    ''' has suppressed events.
    ''' </summary>
    Private Sub SyncSizePresetComboFromValue(val As Double)
        Dim rounded As Double = Math.Round(val, 2)
        If Math.Abs(rounded - 0.5) < 0.001 Then
            cmbSizePreset.SelectedIndex = 0
        ElseIf Math.Abs(rounded - 1.0) < 0.001 Then
            cmbSizePreset.SelectedIndex = 1
        ElseIf Math.Abs(rounded - 2.0) < 0.001 Then
            cmbSizePreset.SelectedIndex = 2
        ElseIf Math.Abs(rounded - 3.0) < 0.001 Then
            cmbSizePreset.SelectedIndex = 3
        Else
            cmbSizePreset.SelectedIndex = CustomSizePresetIndex
        End If
    End Sub

    ''' <summary>
    ''' Enables dropping on the given control and every nested control, so a file dropped anywhere
    ''' in the tree reaches the same two handlers.
    ''' </summary>
    Private Sub InitializeDragDropRecursive(parent As Control)
        parent.AllowDrop = True
        AddHandler parent.DragEnter, AddressOf Common_DragEnter
        AddHandler parent.DragDrop, AddressOf Common_DragDrop

        For Each ctrl As Control In parent.Controls
            InitializeDragDropRecursive(ctrl)
        Next
    End Sub

    ''' <summary>
    ''' Shows the copy cursor only when the drag contains a supported video and no conversion is
    ''' running. Otherwise the drop is refused.
    ''' </summary>
    Private Sub Common_DragEnter(sender As Object, e As DragEventArgs)
        If _isConverting Then
            e.Effect = DragDropEffects.None
            Return
        End If

        If Not String.IsNullOrEmpty(ExtractSupportedVideoPath(e.Data)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub Common_DragDrop(sender As Object, e As DragEventArgs)
        If _isConverting Then
            Return
        End If

        Dim filePath = ExtractSupportedVideoPath(e.Data)
        ' The file is handled through BeginInvoke, so the drop event returns before loading
        ' starts. filePath is an empty string when the drop held no supported file.
        BeginInvoke(New Action(Of String)(AddressOf HandleDroppedFile), filePath)
    End Sub

    ''' <summary>
    ''' Returns the first dropped path whose extension is in SupportedExtensions. Matching ignores
    ''' case, so clip.MP4 matches ".mp4". Path.GetExtension includes the dot, so entries must
    ''' include it too. Unsupported files in the same drop are skipped, and an empty string means
    ''' none matched.
    ''' </summary>
    Private Shared Function ExtractSupportedVideoPath(data As IDataObject) As String
        If data Is Nothing OrElse Not data.GetDataPresent(DataFormats.FileDrop) Then
            Return String.Empty
        End If

        Dim filePaths = TryCast(data.GetData(DataFormats.FileDrop), String())
        If filePaths Is Nothing OrElse filePaths.Length = 0 Then
            Return String.Empty
        End If

        For Each path In filePaths
            If String.IsNullOrWhiteSpace(path) Then
                Continue For
            End If

            Dim extension = System.IO.Path.GetExtension(path)
            For Each supportedExtension In SupportedExtensions
                If String.Equals(extension, supportedExtension, StringComparison.OrdinalIgnoreCase) Then
                    Return path
                End If
            Next
        Next

        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns True at once when the tools are found. Otherwise it offers the automatic setup
    ''' dialog. Success counts only if the dialog returns OK and a fresh check then finds the tools.
    ''' In every other case the manual guide is shown, and False tells the caller to stop its
    ''' operation.
    ''' </summary>
    Private Function EnsureEngineReadyOrPrompt() As Boolean
        If Services.FfmpegLocator.AreToolsAvailable() Then
            Return True
        End If

        Using dialog As New FfmpegSetupDialog(True)
            If dialog.ShowDialog(Me) = DialogResult.OK AndAlso Services.FfmpegLocator.AreToolsAvailable() Then
                Me.AppendLog("動画変換エンジンの自動準備が完了しました。")
                Me.SetStatusBarMessage("動画変換エンジンの準備が完了しました。")
                Return True
            End If
        End Using

        Me.ShowManualEngineSetupGuide(True)
        Return False
    End Function

    ''' <summary>
    ''' Does nothing if the tools turned up in the meantime. abortedOperation only chooses the
    ''' wording: "operation stopped" or "not yet prepared". Both messages log the folder where the
    ''' tools can be placed by hand.
    ''' </summary>
    Private Sub ShowManualEngineSetupGuide(abortedOperation As Boolean)
        If Services.FfmpegLocator.AreToolsAvailable() Then
            Return
        End If

        If abortedOperation Then
            Me.SetStatusBarMessage("動画変換エンジンが準備されていないため、処理を中止しました。")
            Me.AppendLog("動画変換エンジンが未準備のため、処理を中止しました（手動で準備する場合の配置先: " & Services.FfmpegLocator.BinDirectoryPath & "）。")
        Else
            Me.SetStatusBarMessage("動画変換エンジンはまだ準備されていません。")
            Me.AppendLog("動画変換エンジンはまだ準備されていません（手動で準備する場合の配置先: " & Services.FfmpegLocator.BinDirectoryPath & "）。")
        End If

        Dim answer = XtraMessageBox.Show(
            Me,
            Services.FfmpegLocator.BuildMissingToolsGuideMessage(),
            "動画変換エンジンを手動で準備する方法",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Information)

        ' Answering Yes opens the bin folder, so the user can copy the tools there.
        If answer = DialogResult.Yes Then
            Me.OpenBinDirectory()
        End If
    End Sub

    Private Sub OpenBinDirectory()
        Try
            ' The folder is created first so Explorer always has somewhere to open. The path is
            ' quoted so spaces in it survive the command line.
            Services.FfmpegLocator.EnsureBinDirectoryExists()
            Dim startInfo As New ProcessStartInfo("explorer.exe", """" & Services.FfmpegLocator.BinDirectoryPath & """")
            startInfo.UseShellExecute = True
            ' Using only releases the Process handle. The Explorer window stays open, and a
            ' Nothing result from Process.Start is allowed.
            Using Process.Start(startInfo)
            End Using
        Catch ex As Exception
            XtraMessageBox.Show(Me, Services.UserFriendlyErrorHelper.FormatExceptionMessage(ex, "「bin」フォルダを開く処理"), "フォルダ起動エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the form to its empty state. It is refused during a conversion, because the running
    ''' job still uses the current source and output fields.
    ''' </summary>
    Private Sub ClearLoadedVideo()
        If _isConverting Then
            Return
        End If

        ' 実行中のプレビュー抽出をキャンセルする
        If _previewExtractCts IsNot Nothing Then
            _previewExtractCts.Cancel()
            _previewExtractCts.Dispose()
            _previewExtractCts = Nothing
        End If
        _currentSource = Nothing
        _lastResult = Nothing

        ' The image is detached before it is disposed, so the picture box is never left holding a
        ' disposed image.
        If picPreview.Image IsNot Nothing Then
            Dim old = picPreview.Image
            picPreview.Image = Nothing
            old.Dispose()
        End If

        ' The input fields are reset with handlers suppressed, so each cleared field does not
        ' trigger its own recalculation. A single UpdateUiCalculations runs at the end instead.
        _suppressOptionEvents = True
        Try
            txtInputPath.Text = String.Empty
            txtInputPath.ToolTip = "読み込んだ元動画ファイルを表示します。右クリックメニューから再生やフォルダ表示ができます。"
            lblSourceSummary.Text = "解像度： -" & Environment.NewLine & "再生時間： -" & Environment.NewLine & "FPS： -  ／  元容量： -"
            _trimStartSec = 0
            _trimEndSec = 0
            _outputWebmPath = String.Empty
        Finally
            _suppressOptionEvents = False
        End Try
        memoHtmlCode.Text = String.Empty

        ' クリア後は次の変換準備状態に戻す
        ResetResultComparisonStyle()
        SetStatusProgress(0)

        UpdateUiCalculations()
        SyncActionEnabledStates()
        SetStatusBarMessage("読み込み中の動画と結果をクリアしました。")
        AppendLog("読み込み中の動画情報をクリアしました。")
    End Sub

    ''' <summary>
    ''' Returning the Use* options to False drops the color overrides, so the label falls back to
    ''' its default look. It also puts back the placeholder text.
    ''' </summary>
    Private Sub ResetResultComparisonStyle()
        lblResultComparison.Appearance.BackColor = Drawing.Color.Empty
        lblResultComparison.Appearance.Options.UseBackColor = False
        lblResultComparison.Appearance.BorderColor = Drawing.Color.Empty
        lblResultComparison.Appearance.Options.UseBorderColor = False
        lblResultComparison.Appearance.ForeColor = Drawing.Color.Empty
        lblResultComparison.Appearance.Options.UseForeColor = False
        lblResultComparison.BorderStyle = BorderStyles.Default

        lblResultComparison.Text = "容量比較結果：変換を実行すると「変換前 → 変換後（軽量化率）」がここに表示されます"
    End Sub

    ''' <summary>
    ''' Removes any color and border overrides from the bitrate estimate label in the same way, but
    ''' leaves its text unchanged.
    ''' </summary>
    Private Sub ResetBitrateEstimateStyle()
        lblBitrateEstimate.Appearance.BackColor = Drawing.Color.Empty
        lblBitrateEstimate.Appearance.Options.UseBackColor = False
        lblBitrateEstimate.Appearance.BorderColor = Drawing.Color.Empty
        lblBitrateEstimate.Appearance.Options.UseBorderColor = False
        lblBitrateEstimate.Appearance.ForeColor = Drawing.Color.Empty
        lblBitrateEstimate.Appearance.Options.UseForeColor = False
        lblBitrateEstimate.BorderStyle = BorderStyles.Default
    End Sub

    ''' <summary>
    ''' Choosing presets 0 to 3 writes 0.5, 1, 2 or 3 MB into the spinner. The write is suppressed,
    ''' so spnTargetMb_EditValueChanged does not recalculate a second time. Any other index, such as
    ''' custom, keeps the current value, and the calculation runs once at the end.
    ''' </summary>
    Private Sub cmbSizePreset_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbSizePreset.SelectedIndexChanged
        If Me._suppressOptionEvents Then
            Return
        End If

        Dim index As Integer = cmbSizePreset.SelectedIndex
        _suppressOptionEvents = True
        Try
            Select Case index
                Case 0 : spnTargetMb.Value = 0.5D
                Case 1 : spnTargetMb.Value = 1.0D
                Case 2 : spnTargetMb.Value = 2.0D
                Case 3 : spnTargetMb.Value = 3.0D
            End Select
        Finally
            _suppressOptionEvents = False
        End Try

        spnTargetMb.Enabled = (Not _isConverting AndAlso (index = CustomSizePresetIndex))

        UpdateUiCalculations()
    End Sub

    ''' <summary>
    ''' A typed custom size updates the estimates at once, unless a programmatic change is in
    ''' progress.
    ''' </summary>
    Private Sub spnTargetMb_EditValueChanged(sender As Object, e As System.EventArgs) Handles spnTargetMb.EditValueChanged
        If Me._suppressOptionEvents Then
            Return
        End If
        UpdateUiCalculations()
    End Sub


    ''' <summary>
    ''' The offset slider matters only when a crop preset other than index 0 is chosen. Enabled
    ''' states are resynced because reset crop depends on both the preset and the offset.
    ''' </summary>
    Private Sub cmbCropPreset_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbCropPreset.SelectedIndexChanged
        If Me._suppressOptionEvents Then
            Return
        End If
        trkVerticalOffset.Enabled = (cmbCropPreset.SelectedIndex > 0)
        UpdateUiCalculations()
        SyncActionEnabledStates()
    End Sub

    ''' <summary>
    ''' Moving the offset changes whether reset crop is available, so enabled states are refreshed
    ''' after the estimates.
    ''' </summary>
    Private Sub trkVerticalOffset_EditValueChanged(sender As Object, e As System.EventArgs) Handles trkVerticalOffset.EditValueChanged
        If Me._suppressOptionEvents Then
            Return
        End If
        UpdateUiCalculations()
        SyncActionEnabledStates()
    End Sub

    ''' <summary>
    ''' Passes the dialog a snapshot of the log joined into one text, plus a callback it can use to
    ''' clear the stored lines.
    ''' </summary>
    Private Sub OpenConversionLogDialog()
        Dim logText As String = String.Join(Environment.NewLine, _logLines)

        Using dialog As New ConversionLogDialog(logText, AddressOf ClearLogLinesInternal)
            dialog.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Empties the shared _logLines list and reports the clear on the status bar.
    ''' </summary>
    Private Sub ClearLogLinesInternal()
        _logLines.Clear()
        Me.SetStatusBarMessage("変換ログをクリアしました。")
    End Sub

End Class
