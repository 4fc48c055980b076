' Builds conversion options from the form's controls and fields, and turns them into on-screen
' feedback: an offset label, an output-size and bitrate estimate, and a preview overlay that
' darkens everything outside the crop area. UpdateUiCalculations and picPreview_Paint both rebuild
' options through BuildCurrentOptions and call the same crop calculation, so the text and the
' overlay always agree; UpdateUiCalculations ends by invalidating the preview so Paint redraws
' with the new values. The reset routines raise _suppressOptionEvents around their control changes
' and recalculate once at the end. Most actions return early while _isConverting is set, and the
' ribbon handlers delegate to the helpers here.
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.IO

Imports DevExpress.XtraEditors
Imports WebHeaderVideoOptimizer.Models
Imports WebHeaderVideoOptimizer.Services

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

#Region "UI計算・描画"

    ''' <summary>現在のUI項目から変換設定を組み立てる</summary>
    Private Function BuildCurrentOptions() As ConvertOptions
        ' コンボボックスの選択位置（0=切り抜きなし / 1〜4=プリセット）をそのまま切り抜きプリセットへ変換する
        Dim cropPreset As CropPresetType = CropPresetType.Original
        ' The combo's position is the only source of the preset, so reordering its items changes
        ' which crop is applied; index 0, and any index outside 1 to 4 (including -1 with nothing
        ' selected), falls back to Original.
        Select Case cmbCropPreset.SelectedIndex
            Case 1
                cropPreset = CropPresetType.Fixed1920x600
            Case 2
                cropPreset = CropPresetType.Fixed1280x480
            Case 3
                cropPreset = CropPresetType.Aspect16x9
            Case 4
                cropPreset = CropPresetType.Aspect21x9
            Case Else
                cropPreset = CropPresetType.Original
        End Select

        ' Options are still built when no video is loaded, with an empty input path, so the offset
        ' label can be shown before any file is opened.
        Dim inputPath = If(_currentSource IsNot Nothing, _currentSource.FilePath, String.Empty)

        ' The output path goes through NormalizeOutputPath on every build, and the spin editor's
        ' Decimal value becomes a Double; the vertical offset is the trackbar's integer value.
        Return New ConvertOptions With {
            .InputFilePath = inputPath,
            .OutputWebmPath = NormalizeOutputPath(_outputWebmPath),
            .TargetSizeMb = CDbl(spnTargetMb.Value),
            .Codec = _selectedCodec,
            .CropPreset = cropPreset,
            .VerticalOffsetPercent = trkVerticalOffset.Value,
            .TrimStartSec = _trimStartSec,
            .TrimEndSec = _trimEndSec,
            .RemoveAudio = _removeAudio,
            .LoopCrossfadeSec = _loopCrossfadeSec
        }
    End Function

    ''' <summary>プレビューと目標容量から自動計算される画質（ビットレート）などを表示する</summary>
    Private Sub UpdateUiCalculations()
        ' Rebuilt on each call so the labels always reflect the controls as they are now.
        Dim options = BuildCurrentOptions()

        ' 縦位置オフセットの数値表示を更新する
        Dim positionLabel As String
        ' Ranges are checked in order: up to 15 is upper, 85 and above is lower, exactly 50 is
        ' centre, and anything else is custom; for example, 15 gives upper, 16 and 49 give custom.
        If options.VerticalOffsetPercent <= 15 Then
            positionLabel = "上部寄り"
        ElseIf options.VerticalOffsetPercent >= 85 Then
            positionLabel = "下部寄り"
        ElseIf options.VerticalOffsetPercent = 50 Then
            positionLabel = "中央"
        Else
            positionLabel = "カスタム"
        End If

        ' InvariantCulture keeps the number formatting the same whatever the user's regional
        ' settings are.
        lblOffsetValue.Text = String.Format(
            CultureInfo.InvariantCulture,
            "縦位置オフセット: {0}%（{1}）",
            options.VerticalOffsetPercent,
            positionLabel
        )

        ' With no source there is nothing to calculate: any earlier warning style is cleared, a
        ' placeholder is shown, and the preview is still invalidated so Paint switches to the drop
        ' guide.
        If _currentSource Is Nothing Then
            ResetBitrateEstimateStyle()
            lblBitrateEstimate.Text = "目標容量に合わせた画質を自動計算します（動画を読み込むと表示）"
            picPreview.Invalidate()
            Return
        End If

        ' Duration is derived from the source length together with the options, so trim settings
        ' change the bitrate shown.
        Dim durationSec = BitrateCalculator.CalculateOutputDurationSec(_currentSource.DurationSec, options)
        ' Audio counts toward the budget only when it is kept and the source actually has an audio
        ' track.
        Dim includeAudio = (Not options.RemoveAudio) AndAlso _currentSource.HasAudio
        ' targetKbps is the figure shown to the user, while estimatedKbps, the video-only
        ' estimate, decides whether the warning style applies.
        Dim targetKbps = BitrateCalculator.CalculateTargetKbps(options.TargetSizeMb, durationSec)
        Dim estimatedKbps = BitrateCalculator.CalculateVideoKbps(options.TargetSizeMb, durationSec, includeAudio)
        Dim cropLayout = BitrateCalculator.CalculateCropAndScale(_currentSource.Width, _currentSource.Height, options.CropPreset, options.VerticalOffsetPercent)

        ' Below 220 kbps the label is styled as a warning; each Use* option must be set to True,
        ' or the appearance colours set on the line above it are not applied.
        Dim isLowBitrate = estimatedKbps < 220
        If isLowBitrate Then
            lblBitrateEstimate.Appearance.BackColor = UiPalette.WarningBackground
            lblBitrateEstimate.Appearance.Options.UseBackColor = True
            lblBitrateEstimate.Appearance.BorderColor = UiPalette.WarningBorder
            lblBitrateEstimate.Appearance.Options.UseBorderColor = True
            lblBitrateEstimate.Appearance.ForeColor = UiPalette.WarningText
            lblBitrateEstimate.Appearance.Options.UseForeColor = True
            lblBitrateEstimate.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Else
            ' Resetting on the normal path stops a warning style from an earlier, smaller target
            ' from staying on screen.
            ResetBitrateEstimateStyle()
        End If

        ' The note starts with a line break so it appears as an extra line after the kbps figure.
        Dim lowBitrateNote = If(isLowBitrate, System.Environment.NewLine & "※容量が小さいため画質低下に注意", String.Empty)
        ' Placeholder {5} is a line break used twice, giving three lines: output size, duration to
        ' two decimals, and target kbps, followed by the optional note.
        lblBitrateEstimate.Text = String.Format(
            CultureInfo.InvariantCulture,
            "出力: {0}×{1} px{5}長さ: {2:F2}秒{5}自動画質: {3} kbps{4}",
            cropLayout.OutputWidth,
            cropLayout.OutputHeight,
            durationSec,
            targetKbps,
            lowBitrateNote,
            System.Environment.NewLine
        )

        ' Forces a repaint so the crop overlay follows the new preset, offset or target size.
        picPreview.Invalidate()
    End Sub

    ''' <summary>切り抜きプリセットと縦位置を既定へ戻す</summary>
    Private Sub ResetCropSettings()
        ' Ignored during a conversion so the settings cannot change under a running job.
        If _isConverting Then Return
        ' The flag keeps the option-change handlers from reacting to each control write; Finally
        ' clears it even if a write throws.
        _suppressOptionEvents = True
        Try
            cmbCropPreset.SelectedIndex = 0
            trkVerticalOffset.Value = 50
            ' The trackbar is disabled because index 0 means no crop, the same rule
            ' SetConvertingState applies (enabled only when the crop index is above 0).
            trkVerticalOffset.Enabled = False
        Finally
            _suppressOptionEvents = False
        End Try
        ' One recalculation and one state sync after all writes, instead of one per control.
        UpdateUiCalculations()
        SyncActionEnabledStates()
        SetStatusBarMessage("切り抜き設定を初期値（切り抜きなし）へ戻しました。")
    End Sub

    ''' <summary>サイズプリセット・目標容量・コーデック・切り抜き設定・オフセット・トリムをすべて初期値に戻す</summary>
    Private Sub ResetSettingsToDefaults()
        ' Same guard as ResetCropSettings, so nothing is reset while converting.
        If _isConverting Then Return
        ' Suppressed so that changing the size preset and target value does not set off the option
        ' handlers halfway through the reset.
        _suppressOptionEvents = True
        Try
            cmbSizePreset.SelectedIndex = 2
            spnTargetMb.Value = 2.0D
            ' The spin editor stays disabled because SetConvertingState enables it only when the
            ' custom size preset is selected.
            spnTargetMb.Enabled = False
            ' Codec, crossfade and audio removal are plain fields with no control written here;
            ' the recalculation below picks them up through BuildCurrentOptions.
            _selectedCodec = VideoCodecType.Vp9
            cmbCropPreset.SelectedIndex = 0
            trkVerticalOffset.Value = 50
            trkVerticalOffset.Enabled = False
            _loopCrossfadeSec = 0.0
            _removeAudio = True
            ' With a source loaded, the trim covers the whole clip: the end is the duration
            ' rounded to two decimals but at least 0.1, so 7.456 s gives 7.46 and 0.04 s gives
            ' 0.1; with no source both ends are 0.
            If _currentSource IsNot Nothing Then
                _trimStartSec = 0.0
                _trimEndSec = Math.Max(0.1, Math.Round(_currentSource.DurationSec, 2))
            Else
                _trimStartSec = 0.0
                _trimEndSec = 0.0
            End If
        Finally
            _suppressOptionEvents = False
        End Try
        UpdateUiCalculations()
        SyncActionEnabledStates()
        SetStatusBarMessage("変換設定を初期値へ戻しました。")
        AppendLog("変換設定を初期値（目標2.0MB / VP9 / 切り抜きなし / 音声カットON）へ戻しました。")
    End Sub

    ''' <summary>プレビュー領域に切り抜き範囲・ガイド線・出力サイズ表示を重ねて描く</summary>
    Private Sub picPreview_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles picPreview.Paint
        ' Runs on every invalidate, including the ones from UpdateUiCalculations, and draws over
        ' the image the PictureBox has already painted.
        Dim g = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias
        Dim clientRect = picPreview.ClientRectangle

        ' 動画が読み込まれていないときはドロップガイド表示
        If _currentSource Is Nothing OrElse picPreview.Image Is Nothing Then
            DrawEmptyDropGuide(g, clientRect)
            Return
        End If

        ' プレビュー領域にフィットする表示枠の計算
        Dim img = picPreview.Image
        ' Zero-sized images and a client area of 10 px or less are skipped, which keeps the fit
        ' ratio and later sizes meaningful.
        If img.Width <= 0 OrElse img.Height <= 0 Then Return
        If clientRect.Width <= 10 OrElse clientRect.Height <= 10 Then Return

        ' Fit-to-box zoom with centring: for a 1920×1080 image in an 800×600 area, zoom =
        ' min(0.4167, 0.5556) = 0.4167, giving 800×450 shown at displayY = 75.
        Dim zoom As Single = Math.Min(CSng(clientRect.Width) / CSng(img.Width), CSng(clientRect.Height) / CSng(img.Height))
        Dim displayWidth As Single = img.Width * zoom
        Dim displayHeight As Single = img.Height * zoom
        Dim displayX As Single = (clientRect.Width - displayWidth) / 2.0F
        Dim displayY As Single = (clientRect.Height - displayHeight) / 2.0F
        Dim displayRect = New RectangleF(displayX, displayY, displayWidth, displayHeight)

        ' 現在の UI 設定から切り抜き範囲をフレーム単位(ピクセル)で算出
        Dim options = BuildCurrentOptions()
        Dim cropLayout = BitrateCalculator.CalculateCropAndScale(_currentSource.Width, _currentSource.Height, options.CropPreset, options.VerticalOffsetPercent)

        ' ソース座標系から表示スケールへのマッピング
        Dim scaleX As Single = displayWidth / _currentSource.Width
        Dim scaleY As Single = displayHeight / _currentSource.Height

        ' Example: source 1920×1080, crop 1920×600 at y = 240, display 800×450 at y = 75; scale
        ' 0.4167 gives a band from y = 175 with a height of 250.
        Dim cropDisplayRect = New RectangleF(
            displayX + cropLayout.CropX * scaleX,
            displayY + cropLayout.CropY * scaleY,
            cropLayout.CropWidth * scaleX,
            cropLayout.CropHeight * scaleY
        )

        ' 切り抜き範囲外を暗転表示
        Using darkOverlayBrush As New SolidBrush(Color.FromArgb(165, UiPalette.DarkCanvas.R, UiPalette.DarkCanvas.G, UiPalette.DarkCanvas.B))
            ' The top and bottom bands span the full width, while the side bands use only the
            ' crop's height, so no area is darkened twice; each band is drawn only when there is a
            ' gap.
            If cropDisplayRect.Top > displayRect.Top Then
                g.FillRectangle(darkOverlayBrush, displayRect.Left, displayRect.Top, displayRect.Width, cropDisplayRect.Top - displayRect.Top)
            End If
            If cropDisplayRect.Bottom < displayRect.Bottom Then
                g.FillRectangle(darkOverlayBrush, displayRect.Left, cropDisplayRect.Bottom, displayRect.Width, displayRect.Bottom - cropDisplayRect.Bottom)
            End If
            If cropDisplayRect.Left > displayRect.Left Then
                g.FillRectangle(darkOverlayBrush, displayRect.Left, cropDisplayRect.Top, cropDisplayRect.Left - displayRect.Left, cropDisplayRect.Height)
            End If
            If cropDisplayRect.Right < displayRect.Right Then
                g.FillRectangle(darkOverlayBrush, cropDisplayRect.Right, cropDisplayRect.Top, displayRect.Right - cropDisplayRect.Right, cropDisplayRect.Height)
            End If
        End Using

        ' 三分割法ガイド線を描画
        Using guidePen As New Pen(Color.FromArgb(75, 255, 255, 255), 1.0F)
            guidePen.DashStyle = DashStyle.Dot
            Dim thirdW = cropDisplayRect.Width / 3.0F
            Dim thirdH = cropDisplayRect.Height / 3.0F
            g.DrawLine(guidePen, cropDisplayRect.Left + thirdW, cropDisplayRect.Top, cropDisplayRect.Left + thirdW, cropDisplayRect.Bottom)
            g.DrawLine(guidePen, cropDisplayRect.Left + thirdW * 2.0F, cropDisplayRect.Top, cropDisplayRect.Left + thirdW * 2.0F, cropDisplayRect.Bottom)
            g.DrawLine(guidePen, cropDisplayRect.Left, cropDisplayRect.Top + thirdH, cropDisplayRect.Right, cropDisplayRect.Top + thirdH)
            g.DrawLine(guidePen, cropDisplayRect.Left, cropDisplayRect.Top + thirdH * 2.0F, cropDisplayRect.Right, cropDisplayRect.Top + thirdH * 2.0F)
        End Using

        ' 切り抜き範囲の枠線
        Using borderPen As New Pen(UiPalette.AccentBlue, 2.0F)
            g.DrawRectangle(borderPen, cropDisplayRect.X, cropDisplayRect.Y, cropDisplayRect.Width, cropDisplayRect.Height)
        End Using

        ' 出力サイズと目安容量のオーバーレイラベル
        Dim infoText = String.Format(
            CultureInfo.InvariantCulture,
            "出力サイズ: {0} × {1} px  (目標 {2:F2} MB)",
            cropLayout.OutputWidth,
            cropLayout.OutputHeight,
            options.TargetSizeMb
        )

        Using labelFont As New Font("Yu Gothic UI", 8.5F, FontStyle.Bold)
            Dim textSize = g.MeasureString(infoText, labelFont)
            ' The label sits 6 px inside the crop corner but is clamped to at least 8 px from the
            ' control edge; the 14/6 padding with text drawn at +7/+3 centres the text in its box.
            Dim labelBackRect = New RectangleF(
                Math.Max(8.0F, cropDisplayRect.Left + 6.0F),
                Math.Max(8.0F, cropDisplayRect.Top + 6.0F),
                textSize.Width + 14.0F,
                textSize.Height + 6.0F
            )
            Using backBrush As New SolidBrush(Color.FromArgb(215, UiPalette.MainNavy.R, UiPalette.MainNavy.G, UiPalette.MainNavy.B))
                Using textBrush As New SolidBrush(Color.White)
                    g.FillRectangle(backBrush, labelBackRect)
                    g.DrawString(infoText, labelFont, textBrush, labelBackRect.X + 7.0F, labelBackRect.Y + 3.0F)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>動画が未読込のときプレビュー領域にドラッグ＆ドロップを促すガイドを描く</summary>
    Private Shared Sub DrawEmptyDropGuide(ByVal g As Graphics, ByVal clientRect As Rectangle)
        ' 22 px inset on each side; if the remaining area is 40 px or less in either direction,
        ' nothing is drawn.
        Dim contentRect = Rectangle.Inflate(clientRect, -22, -22)
        If contentRect.Width <= 40 OrElse contentRect.Height <= 40 Then Return

        ' 破線の枠
        Using dashedPen As New Pen(UiPalette.DarkCanvasBorderGuide, 1.5F)
            dashedPen.DashStyle = DashStyle.Dash
            g.DrawRectangle(dashedPen, contentRect)
        End Using

        Dim centerX As Single = contentRect.X + (contentRect.Width / 2.0F)
        Dim centerY As Single = contentRect.Y + (contentRect.Height / 2.0F)

        ' 円の背景と上向き矢印アイコン
        Dim circleD As Single = 40.0F
        ' The 40 px circle's top is 66 px above centre, so its bottom (centre − 26) stays clear of
        ' the title that starts at centre − 14.
        Dim circleRect = New RectangleF(centerX - (circleD / 2.0F), centerY - 66.0F, circleD, circleD)
        Using circleBrush As New SolidBrush(Color.FromArgb(45, 37, 99, 235))
            Using arrowPen As New Pen(Color.FromArgb(147, 197, 253), 1.8F)
                g.FillEllipse(circleBrush, circleRect)
                g.DrawEllipse(arrowPen, circleRect)
                ' The shaft runs from 10 to 25 px below the circle top; both head strokes end at
                ' the shaft's lower point, and a 16 px bar sits 9 px above the circle's bottom.
                Dim ax = centerX
                Dim ay1 = circleRect.Top + 10.0F
                Dim ay2 = circleRect.Top + 25.0F
                g.DrawLine(arrowPen, ax, ay1, ax, ay2)
                g.DrawLine(arrowPen, ax - 6.0F, ay2 - 6.0F, ax, ay2)
                g.DrawLine(arrowPen, ax + 6.0F, ay2 - 6.0F, ax, ay2)
                g.DrawLine(arrowPen, ax - 8.0F, circleRect.Bottom - 9.0F, ax + 8.0F, circleRect.Bottom - 9.0F)
            End Using
        End Using

        ' テキスト説明
        Dim title = "ここに動画ファイル（MP4 / MOV / WebM）をドラッグ＆ドロップ"
        ' The subtitle has two lines: how to open a video and the three workflow steps.
        Dim subTitle = "または上部ツールバーの「動画を開く」から選択してください" &
                       System.Environment.NewLine & "ステップ： ① 動画を読み込む  →  ② 左で目標容量・比率を選ぶ  →  ③ 上部の「目標容量で書き出し」"

        Using titleFont As New Font("Yu Gothic UI", 11.0F, FontStyle.Bold)
            Using subFont As New Font("Yu Gothic UI", 8.75F, FontStyle.Regular)
                Using titleBrush As New SolidBrush(Color.White)
                    Using subBrush As New SolidBrush(UiPalette.DarkCanvasText)
                        ' Centred horizontally and top-aligned; the Using block disposes the
                        ' StringFormat after both strings are drawn.
                        Dim fmt As New StringFormat()
                        fmt.Alignment = StringAlignment.Center
                        fmt.LineAlignment = StringAlignment.Near
                        Using fmt
                            ' The title band is 28 px high from centre − 14; the subtitle band
                            ' starts at centre + 18 and is 56 px high to fit two lines; both keep
                            ' 16 px side margins.
                            Dim titleRect = New RectangleF(contentRect.X + 16, centerY - 14.0F, contentRect.Width - 32, 28.0F)
                            Dim subRect = New RectangleF(contentRect.X + 16, centerY + 18.0F, contentRect.Width - 32, 56.0F)
                            g.DrawString(title, titleFont, titleBrush, titleRect, fmt)
                            g.DrawString(subTitle, subFont, subBrush, subRect, fmt)
                        End Using
                    End Using
                End Using
            End Using
        End Using
    End Sub

#End Region

#Region "出力パス指定・進捗通知・HTML取得"

    ''' <summary>出力パスをユーザーに指定させる保存ダイアログを開く</summary>
    Private Sub BrowseOutputPath()
        ' Needs a loaded video and no conversion in progress.
        If _isConverting OrElse _currentSource Is Nothing Then Return
        Using dialog As New SaveFileDialog()
            dialog.Title = "最適化WebM動画の保存先を指定（同名の .webp ポスター画像も同時生成されます）"
            dialog.Filter = "WebM 動画ファイル (*.webm)|*.webm"
            dialog.DefaultExt = "webm"

            ' Invalid characters or an overlong path make the split throw; those exceptions are
            ' swallowed so the directory and name stay empty and the fallbacks below take over.
            Dim outputPath = NormalizeOutputPath(_outputWebmPath)
            Dim outputDir As String = String.Empty
            Dim outputName As String = String.Empty
            Try
                If Not String.IsNullOrWhiteSpace(outputPath) Then
                    outputDir = IO.Path.GetDirectoryName(outputPath)
                    outputName = IO.Path.GetFileName(outputPath)
                End If
            Catch ex As ArgumentException
            Catch ex As IO.PathTooLongException
            End Try

            ' Initial folder priority: the folder of the current output path, then the last output
            ' folder, then the last input folder; each is used only if it exists.
            If Not String.IsNullOrEmpty(outputDir) AndAlso IO.Directory.Exists(outputDir) Then
                dialog.InitialDirectory = outputDir
            ElseIf Not String.IsNullOrWhiteSpace(_userSettings.LastOutputDirectory) AndAlso IO.Directory.Exists(_userSettings.LastOutputDirectory) Then
                dialog.InitialDirectory = _userSettings.LastOutputDirectory
            ElseIf Not String.IsNullOrWhiteSpace(_userSettings.LastInputDirectory) AndAlso IO.Directory.Exists(_userSettings.LastInputDirectory) Then
                dialog.InitialDirectory = _userSettings.LastInputDirectory
            End If

            ' Default name: the current output name, otherwise the source name plus
            ' "_header.webm", so "intro.mp4" suggests "intro_header.webm".
            If Not String.IsNullOrWhiteSpace(outputName) Then
                dialog.FileName = outputName
            ElseIf _currentSource IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_currentSource.FilePath) Then
                dialog.FileName = IO.Path.GetFileNameWithoutExtension(_currentSource.FilePath) & "_header.webm"
            End If

            ' Nothing changes on Cancel; on OK the chosen path is stored and the folder remembered
            ' before the estimate and actions refresh.
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                _outputWebmPath = dialog.FileName
                RememberOutputDirectory(dialog.FileName)
                UpdateUiCalculations()
                SyncActionEnabledStates()
                SetStatusBarMessage("保存先を変更しました：" & IO.Path.GetFileName(dialog.FileName))
            End If
        End Using
    End Sub

    ''' <summary>進行中の変換処理をキャンセルする</summary>
    Private Sub CancelConvert()
        ' No-op when not converting, when no token source exists, or when cancellation was already
        ' requested, so repeated clicks do nothing.
        If Not _isConverting OrElse _convertCts Is Nothing OrElse _convertCts.IsCancellationRequested Then Return
        ' The button is disabled first; the job stops only when the conversion code observes the
        ' token.
        bbiCancelConvert.Enabled = False
        SetStatusBarMessage("動画の変換をキャンセルしています...")
        _convertCts.Cancel()
    End Sub

    ''' <summary>変換エンジンから進捗を受け取り、ステータス・ログを更新する</summary>
    Private Sub OnConvertProgressReported(ByVal info As ConvertProgressInfo)
        ' Progress can arrive after the form is closed, so a disposed form is ignored.
        If info Is Nothing OrElse IsDisposed Then Return
        SetStatusProgress(info.OverallPercent)
        ' The progress bar always updates, but the status text changes only when a phase title is
        ' supplied, for example "phase  42% （remaining）".
        If Not String.IsNullOrEmpty(info.PhaseTitle) Then
            Dim statusMessage = String.Format(
                CultureInfo.InvariantCulture,
                "{0}  {1}% （{2}）",
                info.PhaseTitle,
                info.OverallPercent,
                info.FormattedRemainingText
            )
            SetStatusBarMessage(statusMessage)
        End If
        If Not String.IsNullOrWhiteSpace(info.LogLine) Then
            AppendLog(info.LogLine)
        End If
    End Sub

    ''' <summary>変換中かどうかに応じて、操作対象の入力欄を有効/無効切り替えする</summary>
    Private Sub SetConvertingState(ByVal converting As Boolean)
        ' Single place for the enable rules: the target-size spinner only for the custom size
        ' preset, the offset trackbar only when a crop preset is chosen, and both off while
        ' converting.
        _isConverting = converting
        cmbSizePreset.Enabled = Not converting
        spnTargetMb.Enabled = Not converting AndAlso cmbSizePreset.SelectedIndex = CustomSizePresetIndex
        cmbCropPreset.Enabled = Not converting
        trkVerticalOffset.Enabled = Not converting AndAlso cmbCropPreset.SelectedIndex > 0
        SyncActionEnabledStates()
    End Sub

    ''' <summary>生成された <video> HTML コードをクリップボードへコピーする</summary>
    Private Sub CopyHtmlCode()
        ' Empty HTML means nothing has been generated yet, so nothing is copied.
        If String.IsNullOrWhiteSpace(memoHtmlCode.Text) Then Return
        ' The helper shows its own error and status; on success the status is replaced with a
        ' message specific to HTML.
        If Not CopyTextToClipboard(memoHtmlCode.Text, "<video> HTMLコード") Then Return
        ' 成功時の視覚的フィードバック
        bbiCopyHtml.Caption = "コピー完了！"
        SetStatusBarMessage("<video> HTMLコードをクリップボードへコピーしました。そのままWebサイトに貼り付けできます。")
        ' The timer and its handler are created once, so the handler is never attached twice; it
        ' stops itself, which makes each run one-shot.
        If _copyFeedbackTimer Is Nothing Then
            _copyFeedbackTimer = New System.Windows.Forms.Timer() With {.Interval = 2200}
            AddHandler _copyFeedbackTimer.Tick, Sub(s, ev)
                                                     _copyFeedbackTimer.Stop()
                                                     If Not IsDisposed Then bbiCopyHtml.Caption = "HTMLコピー"
                                                 End Sub
        End If
        ' Stop then Start restarts the 2.2 s countdown, so copying again keeps the "copied"
        ' caption up longer.
        _copyFeedbackTimer.Stop()
        _copyFeedbackTimer.Start()
    End Sub

    ''' <summary>テキストをクリップボードへコピーし、成否を返す</summary>
    Private Function CopyTextToClipboard(ByVal text As String, ByVal label As String) As Boolean
        ' Empty text returns False without any message.
        If String.IsNullOrEmpty(text) Then Return False
        Try
            ' Clipboard.SetText throws when another process holds the clipboard; every exception
            ' is reported as busy and returns False.
            Clipboard.SetText(text)
            SetStatusBarMessage(label & "をクリップボードへコピーしました。")
            Return True
        Catch ex As Exception
            XtraMessageBox.Show(Me, "クリップボードが他のアプリで使用中のためコピーできませんでした。数秒おいて再度お試しください。", "コピーエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

#End Region

#Region "既定アプリ起動・エクスプローラー・クリップボード補助"

    ''' <summary>指定ファイルを OS 既定のアプリケーションで開く</summary>
    Private Sub PlayFileWithDefaultApp(ByVal filePath As String, ByVal label As String)
        ' Checked before launch so a missing file gives a clear warning instead of a shell error.
        If String.IsNullOrWhiteSpace(filePath) OrElse Not IO.File.Exists(filePath) Then
            XtraMessageBox.Show(Me, label & "ファイルが見つかりませんでした。先に読み込みまたは書き出しを行ってください。", "ファイルが見つかりません", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Try
            ' ネットワーク共有ドライブ等のパスの場合、オフライン時はあらかじめユーザーに分かりやすい形で通知する
            If UserFriendlyErrorHelper.IsNetworkPath(filePath) AndAlso Not UserFriendlyErrorHelper.IsNetworkAvailable() Then
                XtraMessageBox.Show(Me, "現在オフライン状態のため、ネットワーク上のファイルを開けません。ネットワーク接続を確認してください。", "オフライン通知", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' With UseShellExecute the OS picks the app from the file association; disposing the
            ' returned Process object only releases the handle and does not close the app.
            Dim startInfo = New ProcessStartInfo(filePath) With {.UseShellExecute = True}
            Using startedProcess = Process.Start(startInfo)
                ' プロセスを起動したのみ。
            End Using
            SetStatusBarMessage(label & "を既定アプリで開きました：" & IO.Path.GetFileName(filePath))
        Catch ex As Exception
            XtraMessageBox.Show(Me, UserFriendlyErrorHelper.FormatExceptionMessage(ex, label & "を開く処理"), "ファイル起動エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>指定パスのフォルダをエクスプローラーで開き、ファイルは選択状態にする</summary>
    Private Sub RevealInExplorer(ByVal targetFile As String, ByVal label As String)
        ' Empty paths return silently, with no message.
        If String.IsNullOrWhiteSpace(targetFile) Then Return
        Try
            ' ネットワーク共有ドライブ等のパスの場合、オフライン時はあらかじめユーザーに分かりやすい形で通知する
            If UserFriendlyErrorHelper.IsNetworkPath(targetFile) AndAlso Not UserFriendlyErrorHelper.IsNetworkAvailable() Then
                XtraMessageBox.Show(Me, "現在オフライン状態のため、ネットワーク上のフォルダを開けません。ネットワーク接続を確認してください。", "オフライン通知", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' "/select," with the quoted path opens the folder with the file highlighted; quoting
            ' keeps paths with spaces intact.
            If IO.File.Exists(targetFile) Then
                ' ファイルが存在すれば、エクスプローラーでそのファイルを選択（ハイライト）した状態でフォルダを開く
                Dim startInfo = New ProcessStartInfo("explorer.exe", "/select,""" & targetFile & """") With {.UseShellExecute = True}
                Using startedProcess = Process.Start(startInfo)
                    ' プロセスを起動したのみ。
                End Using
            Else
                ' ファイルが消失している場合でも、ディレクトリが存在すればそのフォルダを開き、ユーザーの操作を妨げない
                Dim dirPath = IO.Path.GetDirectoryName(targetFile)
                If Not String.IsNullOrEmpty(dirPath) AndAlso IO.Directory.Exists(dirPath) Then
                    Dim startInfo = New ProcessStartInfo("explorer.exe", """" & dirPath & """") With {.UseShellExecute = True}
                    Using startedProcess = Process.Start(startInfo)
                        ' プロセスを起動したのみ。
                    End Using
                Else
                    XtraMessageBox.Show(Me, label & "が見つかりませんでした（移動・削除されたか、外付けドライブが切断されている可能性があります）。", "フォルダが見つかりません", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        Catch ex As Exception
            XtraMessageBox.Show(Me, UserFriendlyErrorHelper.FormatExceptionMessage(ex, label & "を開く処理"), "フォルダ起動エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "メニュー／リボン／ステータスバーの共通コマンドイベント"

    ''' <summary>
    ''' The ribbon handlers below only forward to the helpers, so guards and messages live in those
    ''' helpers.
    ''' </summary>
    Private Sub bbiBrowseOutput_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiBrowseOutput.ItemClick
        BrowseOutputPath()
    End Sub

    Private Sub bbiOpenOutputFolder_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenOutputFolder.ItemClick
        ' The output path is passed in, so Explorer highlights the WebM when it exists and
        ' otherwise falls back to its folder.
        RevealInExplorer(GetCurrentOutputWebmPath(), "出力先フォルダ")
    End Sub

    Private Sub bbiPlayOutputVideo_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPlayOutputVideo.ItemClick
        PlayFileWithDefaultApp(GetCurrentOutputWebmPath(), "出力WebM動画")
    End Sub

    Private Sub bbiOpenPosterImage_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenPosterImage.ItemClick
        ' The poster path is worked out separately from the WebM path and opened with the default
        ' image viewer.
        PlayFileWithDefaultApp(GetCurrentOutputPosterPath(), "ポスター画像（.webp）")
    End Sub

    Private Sub bbiExit_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExit.ItemClick
        Close()
    End Sub

    Private Sub bbiCancelConvert_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCancelConvert.ItemClick
        CancelConvert()
    End Sub

    Private Sub bbiCopyHtml_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyHtml.ItemClick
        CopyHtmlCode()
    End Sub

    ''' <summary>
    ''' Shared by the menu item and the toolbar button.
    ''' </summary>
    Private Sub bbiShowLog_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiShowLog.ItemClick, bbiToolbarLog.ItemClick
        OpenConversionLogDialog()
    End Sub

    Private Sub bbiResetSettings_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiResetSettings.ItemClick
        ResetSettingsToDefaults()
    End Sub

    Private Sub bbiClearSource_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiClearSource.ItemClick
        ClearLoadedVideo()
    End Sub

    Private Sub bbiEngineSetup_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiEngineSetup.ItemClick
        ' The setup dialog is modal, so the manual guide appears only after it closes.
        Using dialog As New FfmpegSetupDialog(False)
            dialog.ShowDialog(Me)
        End Using
        ShowManualEngineSetupGuide(False)
    End Sub

    ''' <summary>
    ''' Both the menu and toolbar items open the same help page through OpenExternalUrl.
    ''' </summary>
    Private Sub bbiOnlineManual_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOnlineManual.ItemClick, bbiToolbarOnlineManual.ItemClick
        OpenExternalUrl("https://vendor.example/help/web-header-video.html")
    End Sub

    Private Sub bbiCheckUpdate_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCheckUpdate.ItemClick, bbiToolbarCheckUpdate.ItemClick
        OpenExternalUrl("https://vendor.example/freesoft/")
    End Sub

    ''' <summary>
    ''' The status-bar credit item opens the same site as the menu entry.
    ''' </summary>
    Private Sub bbiOpenOfficialSite_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenOfficialSite.ItemClick, bbiStatusCredit.ItemClick
        OpenExternalUrl("https://vendor.example/")
    End Sub

    Private Sub bbiAbout_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiAbout.ItemClick
        Using dialog As New AboutForm()
            dialog.ShowDialog(Me)
        End Using
    End Sub

    Private Sub bbiPlaySourceVideo_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPlaySourceVideo.ItemClick
        ' Source actions do nothing when no video is loaded.
        If _currentSource IsNot Nothing Then PlayFileWithDefaultApp(_currentSource.FilePath, "元動画")
    End Sub

    Private Sub bbiRevealSourceFolder_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiRevealSourceFolder.ItemClick
        If _currentSource IsNot Nothing Then RevealInExplorer(_currentSource.FilePath, "元動画のフォルダ")
    End Sub

    Private Sub bbiCopySourcePath_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopySourcePath.ItemClick
        If _currentSource IsNot Nothing Then CopyTextToClipboard(_currentSource.FilePath, "元動画のファイルパス")
    End Sub

    Private Sub bbiResetCrop_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiResetCrop.ItemClick
        ResetCropSettings()
    End Sub

    Private Sub bbiCopyHtmlSelected_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyHtmlSelected.ItemClick
        ' Copies only when some text is selected; an empty selection does nothing.
        If memoHtmlCode.SelectionLength > 0 Then CopyTextToClipboard(memoHtmlCode.SelectedText, "選択したHTMLテキスト")
    End Sub

    Private Sub bbiSelectAllHtml_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSelectAllHtml.ItemClick
        ' Focus comes first so that the selection is visible after SelectAll.
        If Not String.IsNullOrEmpty(memoHtmlCode.Text) Then
            memoHtmlCode.Focus()
            memoHtmlCode.SelectAll()
        End If
    End Sub

    Private Sub bbiCopyOutputWebmPath_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyOutputWebmPath.ItemClick
        ' An empty output path is rejected silently by CopyTextToClipboard.
        CopyTextToClipboard(GetCurrentOutputWebmPath(), "出力WebMのファイルパス")
    End Sub

    Private Sub bbiCopyOutputPosterPath_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyOutputPosterPath.ItemClick
        CopyTextToClipboard(GetCurrentOutputPosterPath(), "ポスターWebPのファイルパス")
    End Sub

    Private Sub bbiCopyComparisonText_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyComparisonText.ItemClick
        ' Copies the comparison label's text as shown, only after a conversion result exists.
        If _lastResult IsNot Nothing Then CopyTextToClipboard(lblResultComparison.Text, "容量比較結果")
    End Sub

#End Region

End Class
