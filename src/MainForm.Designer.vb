Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    '''<summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.toolTipControllerMain = New DevExpress.Utils.ToolTipController(Me.components)
        Me.barManagerMain = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barMainMenu = New DevExpress.XtraBars.Bar()
        Me.bsiFile = New DevExpress.XtraBars.BarSubItem()
        Me.bbiFileOpen = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBrowseOutput = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenOutputFolder = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPlayOutputVideo = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenPosterImage = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExit = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiConvert = New DevExpress.XtraBars.BarSubItem()
        Me.bbiStartConvert = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCancelConvert = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyHtml = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiRefreshPreview = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiShowLog = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiResetSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiClearSource = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiTools = New DevExpress.XtraBars.BarSubItem()
        Me.bbiEngineSetup = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiHelp = New DevExpress.XtraBars.BarSubItem()
        Me.bbiOnlineManual = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCheckUpdate = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenOfficialSite = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiAbout = New DevExpress.XtraBars.BarButtonItem()
        Me.barManageToolBar = New DevExpress.XtraBars.Bar()
        Me.bbiToolbarLog = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiToolbarSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiToolbarOnlineManual = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiToolbarCheckUpdate = New DevExpress.XtraBars.BarButtonItem()
        Me.barActionToolBar = New DevExpress.XtraBars.Bar()
        Me.barStatusBar = New DevExpress.XtraBars.Bar()
        Me.bsiStatusMessage = New DevExpress.XtraBars.BarStaticItem()
        Me.beiStatusProgress = New DevExpress.XtraBars.BarEditItem()
        Me.riStatusProgress = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()
        Me.bbiStatusCredit = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.bbiPlaySourceVideo = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiRevealSourceFolder = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopySourcePath = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiResetCrop = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyHtmlSelected = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSelectAllHtml = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyOutputWebmPath = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyOutputPosterPath = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyComparisonText = New DevExpress.XtraBars.BarButtonItem()
        Me.pmPreview = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.pmHtmlResult = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.pmInputFile = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.lcLeft = New DevExpress.XtraLayout.LayoutControl()
        Me.txtInputPath = New DevExpress.XtraEditors.TextEdit()
        Me.lblSourceSummary = New DevExpress.XtraEditors.LabelControl()
        Me.cmbSizePreset = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.spnTargetMb = New DevExpress.XtraEditors.SpinEdit()
        Me.lblBitrateEstimate = New DevExpress.XtraEditors.LabelControl()
        Me.cmbCropPreset = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblOffsetValue = New DevExpress.XtraEditors.LabelControl()
        Me.trkVerticalOffset = New DevExpress.XtraEditors.TrackBarControl()
        Me.rootLeft = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.grpSourceInfo = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lciInputPath = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciSourceSummary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.grpTargetSize = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lciSizePreset = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciTargetMb = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciBitrateEstimate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.grpHeaderCrop = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lciCropPreset = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciOffsetLabel = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciVerticalOffset = New DevExpress.XtraLayout.LayoutControlItem()
        Me.emptySpaceLeft = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.lcRight = New DevExpress.XtraLayout.LayoutControl()
        Me.picPreview = New DevExpress.XtraEditors.PictureEdit()
        Me.lblResultComparison = New DevExpress.XtraEditors.LabelControl()
        Me.memoHtmlCode = New DevExpress.XtraEditors.MemoEdit()
        Me.rootRight = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.grpPreviewBox = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lciPicPreview = New DevExpress.XtraLayout.LayoutControlItem()
        Me.grpResultHtml = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lciResultComparison = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciMemoHtml = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.barManagerMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.riStatusProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pmPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pmHtmlResult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pmInputFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        CType(Me.lcLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.lcLeft.SuspendLayout()
        CType(Me.txtInputPath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbSizePreset.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnTargetMb.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbCropPreset.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkVerticalOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkVerticalOffset.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rootLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpSourceInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciInputPath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciSourceSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpTargetSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciSizePreset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciTargetMb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciBitrateEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpHeaderCrop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciCropPreset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciOffsetLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciVerticalOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.emptySpaceLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.lcRight.SuspendLayout()
        CType(Me.picPreview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.memoHtmlCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rootRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpPreviewBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciPicPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpResultHtml, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciResultComparison, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciMemoHtml, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'toolTipControllerMain
        '
        Me.toolTipControllerMain.AutoPopDelay = 12000
        Me.toolTipControllerMain.InitialDelay = 300
        Me.toolTipControllerMain.SuperTipMaxWidth = 380
        Me.toolTipControllerMain.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip
        '
        'barManagerMain
        '
        Me.barManagerMain.AllowCustomization = False
        Me.barManagerMain.AllowMoveBarOnToolbar = False
        Me.barManagerMain.AllowQuickCustomization = False
        Me.barManagerMain.AllowShowToolbarsPopup = False
        Me.barManagerMain.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.barMainMenu, Me.barManageToolBar, Me.barActionToolBar, Me.barStatusBar})
        Me.barManagerMain.DockControls.Add(Me.barDockControlTop)
        Me.barManagerMain.DockControls.Add(Me.barDockControlBottom)
        Me.barManagerMain.DockControls.Add(Me.barDockControlLeft)
        Me.barManagerMain.DockControls.Add(Me.barDockControlRight)
        Me.barManagerMain.Form = Me
        Me.barManagerMain.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.bsiFile, Me.bbiFileOpen, Me.bbiBrowseOutput, Me.bbiOpenOutputFolder, Me.bbiPlayOutputVideo, Me.bbiOpenPosterImage, Me.bbiExit, Me.bsiConvert, Me.bbiStartConvert, Me.bbiCancelConvert, Me.bbiCopyHtml, Me.bbiRefreshPreview, Me.bbiOpenSettings, Me.bbiShowLog, Me.bbiResetSettings, Me.bbiClearSource, Me.bsiTools, Me.bbiEngineSetup, Me.bsiHelp, Me.bbiOnlineManual, Me.bbiCheckUpdate, Me.bbiOpenOfficialSite, Me.bbiAbout, Me.bbiToolbarLog, Me.bbiToolbarSettings, Me.bbiToolbarOnlineManual, Me.bbiToolbarCheckUpdate, Me.bsiStatusMessage, Me.beiStatusProgress, Me.bbiStatusCredit, Me.bbiPlaySourceVideo, Me.bbiRevealSourceFolder, Me.bbiCopySourcePath, Me.bbiResetCrop, Me.bbiCopyHtmlSelected, Me.bbiSelectAllHtml, Me.bbiCopyOutputWebmPath, Me.bbiCopyOutputPosterPath, Me.bbiCopyComparisonText})
        Me.barManagerMain.MainMenu = Me.barMainMenu
        Me.barManagerMain.MaxItemId = 40
        Me.barManagerMain.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.riStatusProgress})
        Me.barManagerMain.StatusBar = Me.barStatusBar
        Me.barManagerMain.ToolTipController = Me.toolTipControllerMain
        '
        'barMainMenu
        '
        Me.barMainMenu.BarName = "MainMenu"
        Me.barMainMenu.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Top
        Me.barMainMenu.DockCol = 0
        Me.barMainMenu.DockRow = 0
        Me.barMainMenu.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barMainMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bsiFile), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiConvert), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiTools), New DevExpress.XtraBars.LinkPersistInfo(Me.bsiHelp)})
        Me.barMainMenu.OptionsBar.AllowQuickCustomization = False
        Me.barMainMenu.OptionsBar.DrawDragBorder = False
        Me.barMainMenu.OptionsBar.MultiLine = True
        Me.barMainMenu.OptionsBar.UseWholeRow = True
        Me.barMainMenu.Text = "メインメニュー"
        '
        'bsiFile
        '
        Me.bsiFile.Caption = "ファイル(&F)"
        Me.bsiFile.Id = 0
        Me.bsiFile.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiFileOpen), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiBrowseOutput), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenOutputFolder, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPlayOutputVideo), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenPosterImage), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiExit, True)})
        Me.bsiFile.Name = "bsiFile"
        '
        'bbiFileOpen
        '
        Me.bbiFileOpen.Caption = "動画を開く"
        Me.bbiFileOpen.Hint = "最適化する元動画ファイル（MP4 / MOV / WebM 等）を選択して読み込みます。"
        Me.bbiFileOpen.Id = 1
        Me.bbiFileOpen.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O)
        Me.bbiFileOpen.Name = "bbiFileOpen"
        Me.bbiFileOpen.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiBrowseOutput
        '
        Me.bbiBrowseOutput.Caption = "出力先を指定..."
        Me.bbiBrowseOutput.Hint = "書き出す WebM 動画とポスター WebP 画像の保存先を指定します。"
        Me.bbiBrowseOutput.Id = 2
        Me.bbiBrowseOutput.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S)
        Me.bbiBrowseOutput.Name = "bbiBrowseOutput"
        '
        'bbiOpenOutputFolder
        '
        Me.bbiOpenOutputFolder.Caption = "出力フォルダを開く"
        Me.bbiOpenOutputFolder.Enabled = False
        Me.bbiOpenOutputFolder.Hint = "書き出した WebM 動画とポスター WebP 画像の保存先フォルダをエクスプローラーで開きます。"
        Me.bbiOpenOutputFolder.Id = 3
        Me.bbiOpenOutputFolder.Name = "bbiOpenOutputFolder"
        Me.bbiOpenOutputFolder.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiPlayOutputVideo
        '
        Me.bbiPlayOutputVideo.Caption = "出力WebMを再生"
        Me.bbiPlayOutputVideo.Enabled = False
        Me.bbiPlayOutputVideo.Hint = "書き出した WebM 動画を既定の動画プレイヤーまたはブラウザで再生して確認します。"
        Me.bbiPlayOutputVideo.Id = 4
        Me.bbiPlayOutputVideo.Name = "bbiPlayOutputVideo"
        Me.bbiPlayOutputVideo.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiOpenPosterImage
        '
        Me.bbiOpenPosterImage.Caption = "ポスター画像(.webp)を開く"
        Me.bbiOpenPosterImage.Enabled = False
        Me.bbiOpenPosterImage.Hint = "同時生成された軽量ポスター画像（.webp）を既定アプリで開きます。"
        Me.bbiOpenPosterImage.Id = 5
        Me.bbiOpenPosterImage.Name = "bbiOpenPosterImage"
        '
        'bbiExit
        '
        Me.bbiExit.Caption = "終了(&X)"
        Me.bbiExit.Hint = "アプリケーションを終了します。"
        Me.bbiExit.Id = 6
        Me.bbiExit.Name = "bbiExit"
        '
        'bsiConvert
        '
        Me.bsiConvert.Caption = "変換・操作(&C)"
        Me.bsiConvert.Id = 7
        Me.bsiConvert.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiStartConvert), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCancelConvert), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyHtml, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRefreshPreview), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenSettings, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowLog), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiResetSettings, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiClearSource)})
        Me.bsiConvert.Name = "bsiConvert"
        '
        'bbiStartConvert
        '
        Me.bbiStartConvert.Caption = "目標容量で書き出し"
        Me.bbiStartConvert.Enabled = False
        Me.bbiStartConvert.Hint = "現在の設定で最適化変換を実行し、WebM動画・WebPポスター画像・貼り付け用HTMLコードを一括生成します（F5）。"
        Me.bbiStartConvert.Id = 8
        Me.bbiStartConvert.ItemAppearance.Hovered.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.bbiStartConvert.ItemAppearance.Hovered.ForeColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(78, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.bbiStartConvert.ItemAppearance.Hovered.Options.UseFont = True
        Me.bbiStartConvert.ItemAppearance.Hovered.Options.UseForeColor = True
        Me.bbiStartConvert.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.bbiStartConvert.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(91, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.bbiStartConvert.ItemAppearance.Normal.Options.UseFont = True
        Me.bbiStartConvert.ItemAppearance.Normal.Options.UseForeColor = False
        Me.bbiStartConvert.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.F5)
        Me.bbiStartConvert.Name = "bbiStartConvert"
        Me.bbiStartConvert.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiCancelConvert
        '
        Me.bbiCancelConvert.Caption = "キャンセル"
        Me.bbiCancelConvert.Enabled = False
        Me.bbiCancelConvert.Hint = "実行中の動画変換を安全に中断し、途中の出力ファイルと一時ファイルを削除します。"
        Me.bbiCancelConvert.Id = 9
        Me.bbiCancelConvert.Name = "bbiCancelConvert"
        Me.bbiCancelConvert.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiCopyHtml
        '
        Me.bbiCopyHtml.Caption = "HTMLコピー"
        Me.bbiCopyHtml.Enabled = False
        Me.bbiCopyHtml.Hint = "生成された <video> HTMLコードをクリップボードへコピーします（Ctrl+Shift+C）。"
        Me.bbiCopyHtml.Id = 10
        Me.bbiCopyHtml.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.C)
        Me.bbiCopyHtml.Name = "bbiCopyHtml"
        Me.bbiCopyHtml.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiRefreshPreview
        '
        Me.bbiRefreshPreview.Caption = "プレビュー画像を再取得"
        Me.bbiRefreshPreview.Enabled = False
        Me.bbiRefreshPreview.Hint = "現在のトリミング開始位置からプレビュー画像を再取得します。"
        Me.bbiRefreshPreview.Id = 11
        Me.bbiRefreshPreview.Name = "bbiRefreshPreview"
        '
        'bbiOpenSettings
        '
        Me.bbiOpenSettings.Caption = "詳細設定..."
        Me.bbiOpenSettings.Hint = "映像方式・トリミング範囲・ループ継ぎ目のなめらか接続・音声カット・保存先パスを設定します。"
        Me.bbiOpenSettings.Id = 12
        Me.bbiOpenSettings.Name = "bbiOpenSettings"
        '
        'bbiShowLog
        '
        Me.bbiShowLog.Caption = "変換ログを表示..."
        Me.bbiShowLog.Hint = "変換処理の履歴ログを専用ウィンドウで確認・コピー・保存します（Ctrl+L）。"
        Me.bbiShowLog.Id = 13
        Me.bbiShowLog.ItemShortcut = New DevExpress.XtraBars.BarShortcut(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L)
        Me.bbiShowLog.Name = "bbiShowLog"
        '
        'bbiResetSettings
        '
        Me.bbiResetSettings.Caption = "変換設定を初期値へ戻す"
        Me.bbiResetSettings.Hint = "目標容量・映像方式・切り抜き・ループ設定を初期状態へ戻します。"
        Me.bbiResetSettings.Id = 14
        Me.bbiResetSettings.Name = "bbiResetSettings"
        '
        'bbiClearSource
        '
        Me.bbiClearSource.Caption = "読み込み中の動画をクリア"
        Me.bbiClearSource.Enabled = False
        Me.bbiClearSource.Hint = "現在読み込んでいる元動画とプレビュー・結果表示をクリアします。"
        Me.bbiClearSource.Id = 15
        Me.bbiClearSource.Name = "bbiClearSource"
        '
        'bsiTools
        '
        Me.bsiTools.Caption = "ツール(&T)"
        Me.bsiTools.Id = 16
        Me.bsiTools.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiEngineSetup)})
        Me.bsiTools.Name = "bsiTools"
        '
        'bbiEngineSetup
        '
        Me.bbiEngineSetup.Caption = "動画変換エンジンの確認・自動準備..."
        Me.bbiEngineSetup.Hint = "動画変換エンジンの準備状況を確認し、必要に応じて1クリックで自動セットアップします。"
        Me.bbiEngineSetup.Id = 17
        Me.bbiEngineSetup.Name = "bbiEngineSetup"
        '
        'bsiHelp
        '
        Me.bsiHelp.Caption = "ヘルプ(&H)"
        Me.bsiHelp.Id = 18
        Me.bsiHelp.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOnlineManual), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCheckUpdate), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenOfficialSite), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiAbout, True)})
        Me.bsiHelp.Name = "bsiHelp"
        '
        'bbiOnlineManual
        '
        Me.bbiOnlineManual.Caption = "オンラインマニュアルを開く"
        Me.bbiOnlineManual.Hint = "オンラインマニュアルを既定のブラウザで開きます。"
        Me.bbiOnlineManual.Id = 19
        Me.bbiOnlineManual.Name = "bbiOnlineManual"
        '
        'bbiCheckUpdate
        '
        Me.bbiCheckUpdate.Caption = "最新版を確認"
        Me.bbiCheckUpdate.Hint = "公式フリーソフト配布ページを既定のブラウザで開きます。"
        Me.bbiCheckUpdate.Id = 20
        Me.bbiCheckUpdate.Name = "bbiCheckUpdate"
        '
        'bbiOpenOfficialSite
        '
        Me.bbiOpenOfficialSite.Caption = "WELDALIA公式サイトを開く"
        Me.bbiOpenOfficialSite.Hint = "クリックしてWELDALIA公式サイトを開く"
        Me.bbiOpenOfficialSite.Id = 21
        Me.bbiOpenOfficialSite.Name = "bbiOpenOfficialSite"
        '
        'bbiAbout
        '
        Me.bbiAbout.Caption = "バージョン情報"
        Me.bbiAbout.Hint = "このソフトウェアのバージョン情報と提供元情報を表示します。"
        Me.bbiAbout.Id = 22
        Me.bbiAbout.Name = "bbiAbout"
        '
        'barManageToolBar
        '
        Me.barManageToolBar.BarName = "ManageToolBar"
        Me.barManageToolBar.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Top
        Me.barManageToolBar.DockCol = 0
        Me.barManageToolBar.DockRow = 1
        Me.barManageToolBar.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barManageToolBar.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiFileOpen), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiToolbarLog), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiToolbarSettings), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiToolbarOnlineManual, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiToolbarCheckUpdate)})
        Me.barManageToolBar.OptionsBar.AllowQuickCustomization = False
        Me.barManageToolBar.OptionsBar.DrawDragBorder = False
        Me.barManageToolBar.OptionsBar.MultiLine = False
        Me.barManageToolBar.OptionsBar.UseWholeRow = True
        Me.barManageToolBar.Text = "素材・管理ツールバー"
        '
        'bbiToolbarLog
        '
        Me.bbiToolbarLog.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiToolbarLog.Caption = "変換ログ"
        Me.bbiToolbarLog.Hint = "変換処理の履歴ログを表示します（Ctrl+L）。"
        Me.bbiToolbarLog.Id = 23
        Me.bbiToolbarLog.Name = "bbiToolbarLog"
        Me.bbiToolbarLog.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiToolbarSettings
        '
        Me.bbiToolbarSettings.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiToolbarSettings.Caption = "詳細設定"
        Me.bbiToolbarSettings.Hint = "映像方式・トリミング・ループ継ぎ目のなめらか接続・音声カット・保存先を設定します。"
        Me.bbiToolbarSettings.Id = 24
        Me.bbiToolbarSettings.Name = "bbiToolbarSettings"
        Me.bbiToolbarSettings.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiToolbarOnlineManual
        '
        Me.bbiToolbarOnlineManual.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiToolbarOnlineManual.Caption = "オンラインマニュアル"
        Me.bbiToolbarOnlineManual.Hint = "オンラインマニュアルを既定のブラウザで開きます。"
        Me.bbiToolbarOnlineManual.Id = 25
        Me.bbiToolbarOnlineManual.Name = "bbiToolbarOnlineManual"
        Me.bbiToolbarOnlineManual.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'bbiToolbarCheckUpdate
        '
        Me.bbiToolbarCheckUpdate.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiToolbarCheckUpdate.Caption = "最新版を確認"
        Me.bbiToolbarCheckUpdate.Hint = "公式フリーソフト配布ページを既定のブラウザで開きます。"
        Me.bbiToolbarCheckUpdate.Id = 26
        Me.bbiToolbarCheckUpdate.Name = "bbiToolbarCheckUpdate"
        Me.bbiToolbarCheckUpdate.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'barActionToolBar
        '
        Me.barActionToolBar.BarName = "ActionToolBar"
        Me.barActionToolBar.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Top
        Me.barActionToolBar.DockCol = 0
        Me.barActionToolBar.DockRow = 2
        Me.barActionToolBar.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barActionToolBar.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiStartConvert), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCancelConvert), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyHtml, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenOutputFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPlayOutputVideo)})
        Me.barActionToolBar.OptionsBar.AllowQuickCustomization = False
        Me.barActionToolBar.OptionsBar.DrawDragBorder = False
        Me.barActionToolBar.OptionsBar.MultiLine = False
        Me.barActionToolBar.OptionsBar.UseWholeRow = True
        Me.barActionToolBar.Text = "実行・出力ツールバー"
        '
        'barStatusBar
        '
        Me.barStatusBar.BarName = "StatusBar"
        Me.barStatusBar.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.barStatusBar.DockCol = 0
        Me.barStatusBar.DockRow = 0
        Me.barStatusBar.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.barStatusBar.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bsiStatusMessage), New DevExpress.XtraBars.LinkPersistInfo(Me.beiStatusProgress, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiStatusCredit, True)})
        Me.barStatusBar.OptionsBar.AllowQuickCustomization = False
        Me.barStatusBar.OptionsBar.DrawDragBorder = False
        Me.barStatusBar.OptionsBar.UseWholeRow = True
        Me.barStatusBar.Text = "ステータスバー"
        '
        'bsiStatusMessage
        '
        Me.bsiStatusMessage.AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring
        Me.bsiStatusMessage.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiStatusMessage.Caption = "待機中：動画ファイル（MP4 / MOV / WebM）を右のプレビュー枠へドロップして開始できます。"
        Me.bsiStatusMessage.Id = 27
        Me.bsiStatusMessage.Name = "bsiStatusMessage"
        Me.bsiStatusMessage.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'beiStatusProgress
        '
        Me.beiStatusProgress.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.beiStatusProgress.CanOpenEdit = False
        Me.beiStatusProgress.Edit = Me.riStatusProgress
        Me.beiStatusProgress.EditHeight = 16
        Me.beiStatusProgress.EditValue = 0
        Me.beiStatusProgress.EditWidth = 112
        Me.beiStatusProgress.Hint = "動画変換の進捗率を表示します。"
        Me.beiStatusProgress.Id = 28
        Me.beiStatusProgress.Name = "beiStatusProgress"
        '
        'riStatusProgress
        '
        Me.riStatusProgress.Maximum = 100
        Me.riStatusProgress.Minimum = 0
        Me.riStatusProgress.Name = "riStatusProgress"
        Me.riStatusProgress.PercentView = True
        Me.riStatusProgress.ShowTitle = True
        '
        'bbiStatusCredit
        '
        Me.bbiStatusCredit.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiStatusCredit.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bbiStatusCredit.Caption = "提供：HP作成ソフト WELDALIA（https://weldalia.example/）"
        Me.bbiStatusCredit.Hint = "クリックしてWELDALIA公式サイトを開く"
        Me.bbiStatusCredit.Id = 29
        Me.bbiStatusCredit.ItemAppearance.Hovered.Font = New System.Drawing.Font("Yu Gothic UI", 8.75!, System.Drawing.FontStyle.Underline)
        Me.bbiStatusCredit.ItemAppearance.Hovered.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.bbiStatusCredit.ItemAppearance.Hovered.Options.UseFont = True
        Me.bbiStatusCredit.ItemAppearance.Hovered.Options.UseForeColor = True
        Me.bbiStatusCredit.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.75!, System.Drawing.FontStyle.Underline)
        Me.bbiStatusCredit.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(175, Byte), Integer))
        Me.bbiStatusCredit.ItemAppearance.Normal.Options.UseFont = True
        Me.bbiStatusCredit.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bbiStatusCredit.ItemAppearance.Pressed.Font = New System.Drawing.Font("Yu Gothic UI", 8.75!, System.Drawing.FontStyle.Underline)
        Me.bbiStatusCredit.ItemAppearance.Pressed.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.bbiStatusCredit.ItemAppearance.Pressed.Options.UseFont = True
        Me.bbiStatusCredit.ItemAppearance.Pressed.Options.UseForeColor = True
        Me.bbiStatusCredit.Name = "bbiStatusCredit"
        Me.bbiStatusCredit.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.barManagerMain
        Me.barDockControlTop.Size = New System.Drawing.Size(980, 84)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 702)
        Me.barDockControlBottom.Manager = Me.barManagerMain
        Me.barDockControlBottom.Size = New System.Drawing.Size(980, 28)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 84)
        Me.barDockControlLeft.Manager = Me.barManagerMain
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 618)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(980, 84)
        Me.barDockControlRight.Manager = Me.barManagerMain
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 618)
        '
        'bbiPlaySourceVideo
        '
        Me.bbiPlaySourceVideo.Caption = "元動画を既定プレイヤーで再生"
        Me.bbiPlaySourceVideo.Enabled = False
        Me.bbiPlaySourceVideo.Id = 30
        Me.bbiPlaySourceVideo.Name = "bbiPlaySourceVideo"
        '
        'bbiRevealSourceFolder
        '
        Me.bbiRevealSourceFolder.Caption = "元動画の場所をエクスプローラーで開く"
        Me.bbiRevealSourceFolder.Enabled = False
        Me.bbiRevealSourceFolder.Id = 31
        Me.bbiRevealSourceFolder.Name = "bbiRevealSourceFolder"
        '
        'bbiCopySourcePath
        '
        Me.bbiCopySourcePath.Caption = "元動画のファイルパスをコピー"
        Me.bbiCopySourcePath.Enabled = False
        Me.bbiCopySourcePath.Id = 32
        Me.bbiCopySourcePath.Name = "bbiCopySourcePath"
        '
        'bbiResetCrop
        '
        Me.bbiResetCrop.Caption = "クロップ設定を元に戻す（切り抜きなし）"
        Me.bbiResetCrop.Enabled = False
        Me.bbiResetCrop.Id = 33
        Me.bbiResetCrop.Name = "bbiResetCrop"
        '
        'bbiCopyHtmlSelected
        '
        Me.bbiCopyHtmlSelected.Caption = "選択テキストをコピー"
        Me.bbiCopyHtmlSelected.Enabled = False
        Me.bbiCopyHtmlSelected.Id = 34
        Me.bbiCopyHtmlSelected.Name = "bbiCopyHtmlSelected"
        '
        'bbiSelectAllHtml
        '
        Me.bbiSelectAllHtml.Caption = "HTMLコードをすべて選択"
        Me.bbiSelectAllHtml.Enabled = False
        Me.bbiSelectAllHtml.Id = 35
        Me.bbiSelectAllHtml.Name = "bbiSelectAllHtml"
        '
        'bbiCopyOutputWebmPath
        '
        Me.bbiCopyOutputWebmPath.Caption = "出力WebMのファイルパスをコピー"
        Me.bbiCopyOutputWebmPath.Enabled = False
        Me.bbiCopyOutputWebmPath.Id = 36
        Me.bbiCopyOutputWebmPath.Name = "bbiCopyOutputWebmPath"
        '
        'bbiCopyOutputPosterPath
        '
        Me.bbiCopyOutputPosterPath.Caption = "ポスターWebPのファイルパスをコピー"
        Me.bbiCopyOutputPosterPath.Enabled = False
        Me.bbiCopyOutputPosterPath.Id = 37
        Me.bbiCopyOutputPosterPath.Name = "bbiCopyOutputPosterPath"
        '
        'bbiCopyComparisonText
        '
        Me.bbiCopyComparisonText.Caption = "容量比較結果をコピー"
        Me.bbiCopyComparisonText.Enabled = False
        Me.bbiCopyComparisonText.Id = 38
        Me.bbiCopyComparisonText.Name = "bbiCopyComparisonText"
        '
        'pmPreview
        '
        Me.pmPreview.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiFileOpen), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPlaySourceVideo, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRevealSourceFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopySourcePath), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPlayOutputVideo, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenPosterImage), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenOutputFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRefreshPreview, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiResetCrop), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenSettings, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowLog), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiClearSource, True)})
        Me.pmPreview.Manager = Me.barManagerMain
        Me.pmPreview.Name = "pmPreview"
        '
        'pmHtmlResult
        '
        Me.pmHtmlResult.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyHtml), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyHtmlSelected), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSelectAllHtml), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPlayOutputVideo, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenPosterImage), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenOutputFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyOutputWebmPath, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyOutputPosterPath), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyComparisonText), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowLog, True)})
        Me.pmHtmlResult.Manager = Me.barManagerMain
        Me.pmHtmlResult.Name = "pmHtmlResult"
        '
        'pmInputFile
        '
        Me.pmInputFile.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiFileOpen), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPlaySourceVideo, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRevealSourceFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopySourcePath), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiClearSource, True)})
        Me.pmInputFile.Manager = Me.barManagerMain
        Me.pmInputFile.Name = "pmInputFile"
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitMain.Location = New System.Drawing.Point(0, 84)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.lcLeft)
        Me.splitMain.Panel1MinSize = LeftPaneMinWidthLogical
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.lcRight)
        Me.splitMain.Panel2MinSize = 420
        Me.splitMain.Size = New System.Drawing.Size(980, 618)
        Me.splitMain.SplitterDistance = LeftPaneDefaultWidthLogical
        Me.splitMain.SplitterWidth = 5
        Me.splitMain.TabIndex = 0
        '
        'lcLeft
        '
        Me.lcLeft.Controls.Add(Me.trkVerticalOffset)
        Me.lcLeft.Controls.Add(Me.lblOffsetValue)
        Me.lcLeft.Controls.Add(Me.cmbCropPreset)
        Me.lcLeft.Controls.Add(Me.lblBitrateEstimate)
        Me.lcLeft.Controls.Add(Me.spnTargetMb)
        Me.lcLeft.Controls.Add(Me.cmbSizePreset)
        Me.lcLeft.Controls.Add(Me.lblSourceSummary)
        Me.lcLeft.Controls.Add(Me.txtInputPath)
        Me.lcLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lcLeft.Location = New System.Drawing.Point(0, 0)
        Me.lcLeft.MaximumSize = New System.Drawing.Size(LeftPaneMaxWidthLogical, 0)
        Me.lcLeft.Name = "lcLeft"
        Me.lcLeft.OptionsItemText.TextAlignMode = DevExpress.XtraLayout.TextAlignMode.AutoSize
        Me.lcLeft.Root = Me.rootLeft
        Me.lcLeft.Size = New System.Drawing.Size(LeftPaneDefaultWidthLogical, 618)
        Me.lcLeft.TabIndex = 0
        Me.lcLeft.Text = "設定レイアウト"
        Me.lcLeft.ToolTipController = Me.toolTipControllerMain
        '
        'txtInputPath
        '
        Me.txtInputPath.Location = New System.Drawing.Point(18, 36)
        Me.txtInputPath.Name = "txtInputPath"
        Me.txtInputPath.Properties.NullValuePrompt = "右の枠へ動画をドロップ"
        Me.txtInputPath.Properties.NullValuePromptShowForEmptyValue = True
        Me.txtInputPath.Properties.ReadOnly = True
        Me.txtInputPath.Size = New System.Drawing.Size(214, 22)
        Me.txtInputPath.StyleController = Me.lcLeft
        Me.txtInputPath.TabIndex = 0
        Me.txtInputPath.ToolTip = "読み込んだ元動画ファイルを表示します。右クリックメニューから再生やフォルダ表示ができます。"
        Me.txtInputPath.ToolTipController = Me.toolTipControllerMain
        Me.txtInputPath.ToolTipTitle = "入力動画ファイル"
        '
        'lblSourceSummary
        '
        Me.lblSourceSummary.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Regular)
        Me.lblSourceSummary.Appearance.Options.UseFont = True
        Me.lblSourceSummary.Appearance.Options.UseTextOptions = True
        Me.lblSourceSummary.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblSourceSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblSourceSummary.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.lblSourceSummary.Location = New System.Drawing.Point(18, 64)
        Me.lblSourceSummary.Name = "lblSourceSummary"
        Me.lblSourceSummary.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lblSourceSummary.Size = New System.Drawing.Size(214, 56)
        Me.lblSourceSummary.StyleController = Me.lcLeft
        Me.lblSourceSummary.TabIndex = 1
        Me.lblSourceSummary.Text = "解像度： -" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "再生時間： -" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FPS： -  ／  元容量： -"
        '
        'cmbSizePreset
        '
        Me.cmbSizePreset.Location = New System.Drawing.Point(18, 184)
        Me.cmbSizePreset.Name = "cmbSizePreset"
        Me.cmbSizePreset.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbSizePreset.Properties.Items.AddRange(New Object() {"0.5 MB", "1.0 MB", "2.0 MB（標準）", "3.0 MB", "自由入力"})
        Me.cmbSizePreset.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cmbSizePreset.SelectedIndex = 2
        Me.cmbSizePreset.Size = New System.Drawing.Size(214, 22)
        Me.cmbSizePreset.StyleController = Me.lcLeft
        Me.cmbSizePreset.TabIndex = 2
        Me.cmbSizePreset.ToolTip = "Webサイトの表示速度に合わせた目標ファイル容量をプリセットから選べます。「自由入力」を選ぶと下の数値欄で細かく指定できます。"
        Me.cmbSizePreset.ToolTipController = Me.toolTipControllerMain
        Me.cmbSizePreset.ToolTipTitle = "目標ファイル容量プリセット"
        '
        'spnTargetMb
        '
        Me.spnTargetMb.EditValue = New Decimal(New Integer() {200, 0, 0, 131072})
        Me.spnTargetMb.Enabled = False
        Me.spnTargetMb.Location = New System.Drawing.Point(80, 212)
        Me.spnTargetMb.Name = "spnTargetMb"
        Me.spnTargetMb.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.spnTargetMb.Properties.DisplayFormat.FormatString = "0.00 MB"
        Me.spnTargetMb.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.spnTargetMb.Properties.EditFormat.FormatString = "0.00"
        Me.spnTargetMb.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.spnTargetMb.Properties.Increment = New Decimal(New Integer() {10, 0, 0, 131072})
        Me.spnTargetMb.Properties.IsFloatValue = True
        Me.spnTargetMb.Properties.MaxValue = New Decimal(New Integer() {500, 0, 0, 0})
        Me.spnTargetMb.Properties.MinValue = New Decimal(New Integer() {10, 0, 0, 131072})
        Me.spnTargetMb.Size = New System.Drawing.Size(152, 22)
        Me.spnTargetMb.StyleController = Me.lcLeft
        Me.spnTargetMb.TabIndex = 3
        Me.spnTargetMb.ToolTip = "上の選択肢で「自由入力」を選んだときに、書き出す WebM 動画の上限目標容量（MB）を数値で指定できます。"
        Me.spnTargetMb.ToolTipController = Me.toolTipControllerMain
        Me.spnTargetMb.ToolTipTitle = "目標ファイル容量（自由入力）"
        '
        'lblBitrateEstimate
        '
        Me.lblBitrateEstimate.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblBitrateEstimate.Appearance.Options.UseFont = True
        Me.lblBitrateEstimate.Appearance.Options.UseTextOptions = True
        Me.lblBitrateEstimate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblBitrateEstimate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblBitrateEstimate.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.lblBitrateEstimate.Location = New System.Drawing.Point(18, 240)
        Me.lblBitrateEstimate.Name = "lblBitrateEstimate"
        Me.lblBitrateEstimate.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lblBitrateEstimate.Size = New System.Drawing.Size(214, 44)
        Me.lblBitrateEstimate.StyleController = Me.lcLeft
        Me.lblBitrateEstimate.TabIndex = 4
        Me.lblBitrateEstimate.Text = "目標容量に合わせた画質を自動計算します（動画を読み込むと表示）"
        '
        'cmbCropPreset
        '
        Me.cmbCropPreset.Location = New System.Drawing.Point(18, 348)
        Me.cmbCropPreset.Name = "cmbCropPreset"
        Me.cmbCropPreset.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbCropPreset.Properties.Items.AddRange(New Object() {"元のまま（切り抜きなし）", "1920×600（ワイドヘッダー）", "1280×480（標準バナー）", "16 : 9（ワイド比率）", "21 : 9（超横長シネマ）"})
        Me.cmbCropPreset.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cmbCropPreset.SelectedIndex = 0
        Me.cmbCropPreset.Size = New System.Drawing.Size(214, 22)
        Me.cmbCropPreset.StyleController = Me.lcLeft
        Me.cmbCropPreset.TabIndex = 5
        Me.cmbCropPreset.ToolTip = "Webサイトのヘッダー領域に合わせた横長比率へ自動切り抜きします。右側のプレビュー画面で切り抜き範囲を確認できます。"
        Me.cmbCropPreset.ToolTipController = Me.toolTipControllerMain
        Me.cmbCropPreset.ToolTipTitle = "ヘッダー向け比率クロップ"
        '
        'lblOffsetValue
        '
        Me.lblOffsetValue.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Regular)
        Me.lblOffsetValue.Appearance.Options.UseFont = True
        Me.lblOffsetValue.Appearance.Options.UseTextOptions = True
        Me.lblOffsetValue.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblOffsetValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblOffsetValue.Location = New System.Drawing.Point(18, 376)
        Me.lblOffsetValue.Name = "lblOffsetValue"
        Me.lblOffsetValue.Size = New System.Drawing.Size(214, 15)
        Me.lblOffsetValue.StyleController = Me.lcLeft
        Me.lblOffsetValue.TabIndex = 6
        Me.lblOffsetValue.Text = "縦位置オフセット: 50%（中央）"
        '
        'trkVerticalOffset
        '
        Me.trkVerticalOffset.EditValue = 50
        Me.trkVerticalOffset.Enabled = False
        Me.trkVerticalOffset.Location = New System.Drawing.Point(18, 395)
        Me.trkVerticalOffset.Name = "trkVerticalOffset"
        Me.trkVerticalOffset.Properties.Maximum = 100
        Me.trkVerticalOffset.Properties.Minimum = 0
        Me.trkVerticalOffset.Properties.ShowValueToolTip = True
        Me.trkVerticalOffset.Properties.TickFrequency = 10
        Me.trkVerticalOffset.Size = New System.Drawing.Size(214, 32)
        Me.trkVerticalOffset.StyleController = Me.lcLeft
        Me.trkVerticalOffset.TabIndex = 7
        Me.trkVerticalOffset.ToolTip = "切り抜き枠の縦位置を 0%（最上部）〜 50%（中央）〜 100%（最下部）の範囲で微調整できます。"
        Me.trkVerticalOffset.ToolTipController = Me.toolTipControllerMain
        Me.trkVerticalOffset.ToolTipTitle = "縦位置オフセット調整"
        Me.trkVerticalOffset.Value = 50
        '
        'rootLeft
        '
        Me.rootLeft.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.rootLeft.GroupBordersVisible = False
        Me.rootLeft.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.grpSourceInfo, Me.grpTargetSize, Me.grpHeaderCrop, Me.emptySpaceLeft})
        Me.rootLeft.Name = "rootLeft"
        Me.rootLeft.Padding = New DevExpress.XtraLayout.Utils.Padding(6, 6, 6, 6)
        Me.rootLeft.Size = New System.Drawing.Size(LeftPaneDefaultWidthLogical, 618)
        Me.rootLeft.TextVisible = False
        '
        'grpSourceInfo
        '
        Me.grpSourceInfo.AppearanceGroup.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpSourceInfo.AppearanceGroup.Options.UseFont = True
        Me.grpSourceInfo.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lciInputPath, Me.lciSourceSummary})
        Me.grpSourceInfo.Location = New System.Drawing.Point(0, 0)
        Me.grpSourceInfo.Name = "grpSourceInfo"
        Me.grpSourceInfo.Size = New System.Drawing.Size(238, 128)
        Me.grpSourceInfo.Text = "1. 入力動画情報"
        '
        'lciInputPath
        '
        Me.lciInputPath.Control = Me.txtInputPath
        Me.lciInputPath.Location = New System.Drawing.Point(0, 0)
        Me.lciInputPath.Name = "lciInputPath"
        Me.lciInputPath.Size = New System.Drawing.Size(218, 28)
        Me.lciInputPath.TextSize = New System.Drawing.Size(0, 0)
        Me.lciInputPath.TextVisible = False
        '
        'lciSourceSummary
        '
        Me.lciSourceSummary.Control = Me.lblSourceSummary
        Me.lciSourceSummary.Location = New System.Drawing.Point(0, 28)
        Me.lciSourceSummary.Name = "lciSourceSummary"
        Me.lciSourceSummary.Size = New System.Drawing.Size(218, 62)
        Me.lciSourceSummary.TextSize = New System.Drawing.Size(0, 0)
        Me.lciSourceSummary.TextVisible = False
        '
        'grpTargetSize
        '
        Me.grpTargetSize.AppearanceGroup.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpTargetSize.AppearanceGroup.Options.UseFont = True
        Me.grpTargetSize.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lciSizePreset, Me.lciTargetMb, Me.lciBitrateEstimate})
        Me.grpTargetSize.Location = New System.Drawing.Point(0, 128)
        Me.grpTargetSize.Name = "grpTargetSize"
        Me.grpTargetSize.Size = New System.Drawing.Size(238, 168)
        Me.grpTargetSize.Text = "2. 目標ファイル容量"
        '
        'lciSizePreset
        '
        Me.lciSizePreset.Control = Me.cmbSizePreset
        Me.lciSizePreset.Location = New System.Drawing.Point(0, 0)
        Me.lciSizePreset.Name = "lciSizePreset"
        Me.lciSizePreset.Size = New System.Drawing.Size(218, 48)
        Me.lciSizePreset.Text = "容量プリセット:"
        Me.lciSizePreset.TextLocation = DevExpress.Utils.Locations.Top
        '
        'lciTargetMb
        '
        Me.lciTargetMb.Control = Me.spnTargetMb
        Me.lciTargetMb.Location = New System.Drawing.Point(0, 48)
        Me.lciTargetMb.Name = "lciTargetMb"
        Me.lciTargetMb.Size = New System.Drawing.Size(218, 28)
        Me.lciTargetMb.Text = "目標容量:"
        '
        'lciBitrateEstimate
        '
        Me.lciBitrateEstimate.Control = Me.lblBitrateEstimate
        Me.lciBitrateEstimate.Location = New System.Drawing.Point(0, 76)
        Me.lciBitrateEstimate.Name = "lciBitrateEstimate"
        Me.lciBitrateEstimate.Size = New System.Drawing.Size(218, 54)
        Me.lciBitrateEstimate.TextSize = New System.Drawing.Size(0, 0)
        Me.lciBitrateEstimate.TextVisible = False
        '
        'grpHeaderCrop
        '
        Me.grpHeaderCrop.AppearanceGroup.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpHeaderCrop.AppearanceGroup.Options.UseFont = True
        Me.grpHeaderCrop.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lciCropPreset, Me.lciOffsetLabel, Me.lciVerticalOffset})
        Me.grpHeaderCrop.Location = New System.Drawing.Point(0, 296)
        Me.grpHeaderCrop.Name = "grpHeaderCrop"
        Me.grpHeaderCrop.Size = New System.Drawing.Size(238, 146)
        Me.grpHeaderCrop.Text = "3. ヘッダー比率クロップ"
        '
        'lciCropPreset
        '
        Me.lciCropPreset.Control = Me.cmbCropPreset
        Me.lciCropPreset.Location = New System.Drawing.Point(0, 0)
        Me.lciCropPreset.Name = "lciCropPreset"
        Me.lciCropPreset.Size = New System.Drawing.Size(218, 48)
        Me.lciCropPreset.Text = "切り抜き比率:"
        Me.lciCropPreset.TextLocation = DevExpress.Utils.Locations.Top
        '
        'lciOffsetLabel
        '
        Me.lciOffsetLabel.Control = Me.lblOffsetValue
        Me.lciOffsetLabel.Location = New System.Drawing.Point(0, 48)
        Me.lciOffsetLabel.Name = "lciOffsetLabel"
        Me.lciOffsetLabel.Size = New System.Drawing.Size(218, 22)
        Me.lciOffsetLabel.TextSize = New System.Drawing.Size(0, 0)
        Me.lciOffsetLabel.TextVisible = False
        '
        'lciVerticalOffset
        '
        Me.lciVerticalOffset.Control = Me.trkVerticalOffset
        Me.lciVerticalOffset.Location = New System.Drawing.Point(0, 70)
        Me.lciVerticalOffset.Name = "lciVerticalOffset"
        Me.lciVerticalOffset.Size = New System.Drawing.Size(218, 38)
        Me.lciVerticalOffset.TextSize = New System.Drawing.Size(0, 0)
        Me.lciVerticalOffset.TextVisible = False
        '
        'emptySpaceLeft
        '
        Me.emptySpaceLeft.AllowHotTrack = False
        Me.emptySpaceLeft.Location = New System.Drawing.Point(0, 442)
        Me.emptySpaceLeft.Name = "emptySpaceLeft"
        Me.emptySpaceLeft.Size = New System.Drawing.Size(238, 164)
        Me.emptySpaceLeft.TextSize = New System.Drawing.Size(0, 0)
        '
        'lcRight
        '
        Me.lcRight.Controls.Add(Me.memoHtmlCode)
        Me.lcRight.Controls.Add(Me.lblResultComparison)
        Me.lcRight.Controls.Add(Me.picPreview)
        Me.lcRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lcRight.Location = New System.Drawing.Point(0, 0)
        Me.lcRight.Name = "lcRight"
        Me.lcRight.OptionsItemText.TextAlignMode = DevExpress.XtraLayout.TextAlignMode.AutoSize
        Me.lcRight.Root = Me.rootRight
        Me.lcRight.Size = New System.Drawing.Size(725, 618)
        Me.lcRight.TabIndex = 0
        Me.lcRight.Text = "プレビュー・結果レイアウト"
        Me.lcRight.ToolTipController = Me.toolTipControllerMain
        '
        'picPreview
        '
        Me.picPreview.AllowDrop = True
        Me.picPreview.Location = New System.Drawing.Point(22, 36)
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(15, Byte), Integer), CType(CType(23, Byte), Integer), CType(CType(42, Byte), Integer))
        Me.picPreview.Properties.Appearance.Options.UseBackColor = True
        Me.picPreview.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.picPreview.Properties.NullText = " "
        Me.picPreview.Properties.ShowMenu = False
        Me.picPreview.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.picPreview.Size = New System.Drawing.Size(681, 368)
        Me.picPreview.StyleController = Me.lcRight
        Me.picPreview.TabIndex = 0
        Me.picPreview.ToolTip = "青い枠内が実際に書き出される領域です。比率クロップや縦位置オフセットを動かすと即座に枠が連動します。右クリックメニューから再生・再取得・クリアができます。"
        Me.picPreview.ToolTipController = Me.toolTipControllerMain
        Me.picPreview.ToolTipTitle = "リアルタイム・クロップ範囲プレビュー"
        '
        'lblResultComparison
        '
        Me.lblResultComparison.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblResultComparison.Appearance.Options.UseFont = True
        Me.lblResultComparison.Appearance.Options.UseTextOptions = True
        Me.lblResultComparison.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblResultComparison.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblResultComparison.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.lblResultComparison.Location = New System.Drawing.Point(22, 450)
        Me.lblResultComparison.Name = "lblResultComparison"
        Me.lblResultComparison.Padding = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me.lblResultComparison.Size = New System.Drawing.Size(681, 26)
        Me.lblResultComparison.StyleController = Me.lcRight
        Me.lblResultComparison.TabIndex = 1
        Me.lblResultComparison.Text = "容量比較結果：変換を実行すると「変換前 → 変換後（軽量化率）」がここに表示されます"
        '
        'memoHtmlCode
        '
        Me.memoHtmlCode.Location = New System.Drawing.Point(22, 482)
        Me.memoHtmlCode.Name = "memoHtmlCode"
        Me.memoHtmlCode.Properties.Appearance.Font = New System.Drawing.Font("Consolas", 8.75!, System.Drawing.FontStyle.Regular)
        Me.memoHtmlCode.Properties.Appearance.Options.UseFont = True
        Me.memoHtmlCode.Properties.NullValuePrompt = "書き出し完了後、そのままWebサイトへ貼り付けられる <video autoplay muted loop p" &
    "laysinline poster=""..."">" & " コードが生成されます。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "コピーは上部ツールバーの「HTMLコピー」または右クリックか" &
    "ら実行できます。"
        Me.memoHtmlCode.Properties.NullValuePromptShowForEmptyValue = True
        Me.memoHtmlCode.Properties.ReadOnly = True
        Me.memoHtmlCode.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.memoHtmlCode.Size = New System.Drawing.Size(681, 114)
        Me.memoHtmlCode.StyleController = Me.lcRight
        Me.memoHtmlCode.TabIndex = 2
        '
        'rootRight
        '
        Me.rootRight.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.rootRight.GroupBordersVisible = False
        Me.rootRight.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.grpPreviewBox, Me.grpResultHtml})
        Me.rootRight.Name = "rootRight"
        Me.rootRight.Padding = New DevExpress.XtraLayout.Utils.Padding(8, 8, 6, 6)
        Me.rootRight.Size = New System.Drawing.Size(725, 618)
        Me.rootRight.TextVisible = False
        '
        'grpPreviewBox
        '
        Me.grpPreviewBox.AppearanceGroup.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpPreviewBox.AppearanceGroup.Options.UseFont = True
        Me.grpPreviewBox.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lciPicPreview})
        Me.grpPreviewBox.Location = New System.Drawing.Point(0, 0)
        Me.grpPreviewBox.Name = "grpPreviewBox"
        Me.grpPreviewBox.Size = New System.Drawing.Size(709, 410)
        Me.grpPreviewBox.Text = "リアルタイム・クロップ範囲プレビュー（青枠が出力領域）"
        '
        'lciPicPreview
        '
        Me.lciPicPreview.Control = Me.picPreview
        Me.lciPicPreview.Location = New System.Drawing.Point(0, 0)
        Me.lciPicPreview.MinSize = New System.Drawing.Size(260, 220)
        Me.lciPicPreview.Name = "lciPicPreview"
        Me.lciPicPreview.Size = New System.Drawing.Size(685, 372)
        Me.lciPicPreview.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciPicPreview.TextSize = New System.Drawing.Size(0, 0)
        Me.lciPicPreview.TextVisible = False
        '
        'grpResultHtml
        '
        Me.grpResultHtml.AppearanceGroup.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpResultHtml.AppearanceGroup.Options.UseFont = True
        Me.grpResultHtml.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lciResultComparison, Me.lciMemoHtml})
        Me.grpResultHtml.Location = New System.Drawing.Point(0, 410)
        Me.grpResultHtml.Name = "grpResultHtml"
        Me.grpResultHtml.Size = New System.Drawing.Size(709, 196)
        Me.grpResultHtml.Text = "書き出し結果（容量比較）＆ <video> コード"
        '
        'lciResultComparison
        '
        Me.lciResultComparison.Control = Me.lblResultComparison
        Me.lciResultComparison.Location = New System.Drawing.Point(0, 0)
        Me.lciResultComparison.Name = "lciResultComparison"
        Me.lciResultComparison.Size = New System.Drawing.Size(685, 32)
        Me.lciResultComparison.TextSize = New System.Drawing.Size(0, 0)
        Me.lciResultComparison.TextVisible = False
        '
        'lciMemoHtml
        '
        Me.lciMemoHtml.Control = Me.memoHtmlCode
        Me.lciMemoHtml.Location = New System.Drawing.Point(0, 32)
        Me.lciMemoHtml.MinSize = New System.Drawing.Size(100, 96)
        Me.lciMemoHtml.Name = "lciMemoHtml"
        Me.lciMemoHtml.Size = New System.Drawing.Size(685, 126)
        Me.lciMemoHtml.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciMemoHtml.TextSize = New System.Drawing.Size(0, 0)
        Me.lciMemoHtml.TextVisible = False
        '
        'MainForm
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(980, 730)
        Me.Controls.Add(Me.splitMain)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.MinimumSize = New System.Drawing.Size(860, 640)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ヘッダー動画 目標容量WebM変換スタジオ by WELDALIA"
        CType(Me.barManagerMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.riStatusProgress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pmPreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pmHtmlResult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pmInputFile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        CType(Me.lcLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.lcLeft.ResumeLayout(False)
        CType(Me.txtInputPath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbSizePreset.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnTargetMb.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbCropPreset.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkVerticalOffset.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkVerticalOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rootLeft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpSourceInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciInputPath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciSourceSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpTargetSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciSizePreset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciTargetMb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciBitrateEstimate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpHeaderCrop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciCropPreset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciOffsetLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciVerticalOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.emptySpaceLeft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.lcRight.ResumeLayout(False)
        CType(Me.picPreview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.memoHtmlCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rootRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpPreviewBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciPicPreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpResultHtml, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciResultComparison, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciMemoHtml, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
