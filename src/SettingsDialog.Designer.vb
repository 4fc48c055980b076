Imports DevExpress.XtraEditors.Controls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsDialog
    Inherits DevExpress.XtraEditors.XtraForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        toolTipControllerSettings = New DevExpress.Utils.ToolTipController(components)
        lcSettings = New DevExpress.XtraLayout.LayoutControl()
        cmbCodec = New DevExpress.XtraEditors.ComboBoxEdit()
        pnlTrimRange = New DevExpress.XtraEditors.PanelControl()
        tblTrimRange = New TableLayoutPanel()
        lblTrimStartCap = New DevExpress.XtraEditors.LabelControl()
        spnTrimStart = New DevExpress.XtraEditors.SpinEdit()
        lblTrimEndCap = New DevExpress.XtraEditors.LabelControl()
        spnTrimEnd = New DevExpress.XtraEditors.SpinEdit()
        lblTrimHint = New DevExpress.XtraEditors.LabelControl()
        lblCrossfadeValue = New DevExpress.XtraEditors.LabelControl()
        trkCrossfade = New DevExpress.XtraEditors.TrackBarControl()
        chkRemoveAudio = New DevExpress.XtraEditors.CheckEdit()
        pnlOutputRow = New DevExpress.XtraEditors.PanelControl()
        tblOutputRow = New TableLayoutPanel()
        txtOutputPath = New DevExpress.XtraEditors.TextEdit()
        btnBrowseOutput = New DevExpress.XtraEditors.SimpleButton()
        lblOutputHint = New DevExpress.XtraEditors.LabelControl()
        rootSettings = New DevExpress.XtraLayout.LayoutControlGroup()
        grpCodecAudio = New DevExpress.XtraLayout.LayoutControlGroup()
        lciCodec = New DevExpress.XtraLayout.LayoutControlItem()
        lciRemoveAudio = New DevExpress.XtraLayout.LayoutControlItem()
        grpTrimLoop = New DevExpress.XtraLayout.LayoutControlGroup()
        lciTrimRange = New DevExpress.XtraLayout.LayoutControlItem()
        lciTrimHint = New DevExpress.XtraLayout.LayoutControlItem()
        lciCrossfadeLabel = New DevExpress.XtraLayout.LayoutControlItem()
        lciCrossfade = New DevExpress.XtraLayout.LayoutControlItem()
        grpOutputPath = New DevExpress.XtraLayout.LayoutControlGroup()
        lciOutputRow = New DevExpress.XtraLayout.LayoutControlItem()
        lciOutputHint = New DevExpress.XtraLayout.LayoutControlItem()
        emptySpaceSettings = New DevExpress.XtraLayout.EmptySpaceItem()
        pnlBottom = New DevExpress.XtraEditors.PanelControl()
        btnResetDefaults = New DevExpress.XtraEditors.SimpleButton()
        btnOk = New DevExpress.XtraEditors.SimpleButton()
        btnCancel = New DevExpress.XtraEditors.SimpleButton()
        CType(lcSettings, ComponentModel.ISupportInitialize).BeginInit()
        lcSettings.SuspendLayout()
        CType(cmbCodec.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(pnlTrimRange, ComponentModel.ISupportInitialize).BeginInit()
        pnlTrimRange.SuspendLayout()
        tblTrimRange.SuspendLayout()
        CType(spnTrimStart.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(spnTrimEnd.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(trkCrossfade, ComponentModel.ISupportInitialize).BeginInit()
        CType(trkCrossfade.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(chkRemoveAudio.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(pnlOutputRow, ComponentModel.ISupportInitialize).BeginInit()
        pnlOutputRow.SuspendLayout()
        tblOutputRow.SuspendLayout()
        CType(txtOutputPath.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(rootSettings, ComponentModel.ISupportInitialize).BeginInit()
        CType(grpCodecAudio, ComponentModel.ISupportInitialize).BeginInit()
        CType(lciCodec, ComponentModel.ISupportInitialize).BeginInit()
        CType(lciRemoveAudio, ComponentModel.ISupportInitialize).BeginInit()
        CType(grpTrimLoop, ComponentModel.ISupportInitialize).BeginInit()
        CType(lciTrimRange, ComponentModel.ISupportInitialize).BeginInit()
        CType(lciTrimHint, ComponentModel.ISupportInitialize).BeginInit()
        CType(lciCrossfadeLabel, ComponentModel.ISupportInitialize).BeginInit()
        CType(lciCrossfade, ComponentModel.ISupportInitialize).BeginInit()
        CType(grpOutputPath, ComponentModel.ISupportInitialize).BeginInit()
        CType(lciOutputRow, ComponentModel.ISupportInitialize).BeginInit()
        CType(lciOutputHint, ComponentModel.ISupportInitialize).BeginInit()
        CType(emptySpaceSettings, ComponentModel.ISupportInitialize).BeginInit()
        CType(pnlBottom, ComponentModel.ISupportInitialize).BeginInit()
        pnlBottom.SuspendLayout()
        SuspendLayout()
        ' 
        ' toolTipControllerSettings
        ' 
        toolTipControllerSettings.AutoPopDelay = 12000
        toolTipControllerSettings.InitialDelay = 300
        toolTipControllerSettings.SuperTipMaxWidth = 380
        toolTipControllerSettings.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip
        ' 
        ' lcSettings
        ' 
        lcSettings.Controls.Add(lblOutputHint)
        lcSettings.Controls.Add(pnlOutputRow)
        lcSettings.Controls.Add(chkRemoveAudio)
        lcSettings.Controls.Add(trkCrossfade)
        lcSettings.Controls.Add(lblCrossfadeValue)
        lcSettings.Controls.Add(lblTrimHint)
        lcSettings.Controls.Add(pnlTrimRange)
        lcSettings.Controls.Add(cmbCodec)
        lcSettings.Dock = DockStyle.Fill
        lcSettings.Location = New Point(0, 0)
        lcSettings.Name = "lcSettings"
        lcSettings.OptionsItemText.TextAlignMode = DevExpress.XtraLayout.TextAlignMode.AutoSize
        lcSettings.Root = rootSettings
        lcSettings.Size = New Size(560, 412)
        lcSettings.TabIndex = 0
        lcSettings.ToolTipController = toolTipControllerSettings
        ' 
        ' cmbCodec
        ' 
        cmbCodec.Location = New Point(132, 38)
        cmbCodec.Name = "cmbCodec"
        cmbCodec.Properties.Buttons.AddRange(New EditorButton() {New EditorButton(ButtonPredefines.Combo)})
        cmbCodec.Properties.Items.AddRange(New Object() {"VP9（全ブラウザ対応・高速・おすすめ）", "AV1（さらに高画質・変換にやや時間）"})
        cmbCodec.Properties.TextEditStyle = TextEditStyles.DisableTextEditor
        cmbCodec.SelectedIndex = 0
        cmbCodec.Size = New Size(404, 22)
        cmbCodec.StyleController = lcSettings
        cmbCodec.TabIndex = 0
        cmbCodec.ToolTip = "VP9 はほぼ全てのブラウザで確実に再生でき変換も高速です。AV1 は変換に時間がかかりますが、同じ容量でより滑らかに仕上がります。"
        cmbCodec.ToolTipController = toolTipControllerSettings
        cmbCodec.ToolTipTitle = "映像方式の選択"
        ' 
        ' chkRemoveAudio
        ' 
        chkRemoveAudio.AutoSizeInLayoutControl = True
        chkRemoveAudio.EditValue = True
        chkRemoveAudio.Location = New Point(24, 66)
        chkRemoveAudio.Name = "chkRemoveAudio"
        chkRemoveAudio.Properties.Appearance.Options.UseTextOptions = True
        chkRemoveAudio.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        chkRemoveAudio.Properties.Caption = "音声を自動カットする（ホームページ自動再生・容量節約のためおすすめ）"
        chkRemoveAudio.Size = New Size(512, 22)
        chkRemoveAudio.StyleController = lcSettings
        chkRemoveAudio.TabIndex = 1
        chkRemoveAudio.ToolTip = "ブラウザの自動再生ルールに合わせて音声を取り除き、目標容量をすべて映像のきれいさに充てます。"
        chkRemoveAudio.ToolTipController = toolTipControllerSettings
        chkRemoveAudio.ToolTipTitle = "音声の自動カット（おすすめ）"
        ' 
        ' pnlTrimRange
        ' 
        pnlTrimRange.AutoSize = True
        pnlTrimRange.AutoSizeMode = AutoSizeMode.GrowAndShrink
        pnlTrimRange.BorderStyle = BorderStyles.NoBorder
        pnlTrimRange.Controls.Add(tblTrimRange)
        pnlTrimRange.Location = New Point(24, 134)
        pnlTrimRange.Name = "pnlTrimRange"
        pnlTrimRange.Size = New Size(512, 28)
        pnlTrimRange.TabIndex = 2
        ' 
        ' tblTrimRange
        ' 
        tblTrimRange.AutoSize = True
        tblTrimRange.AutoSizeMode = AutoSizeMode.GrowAndShrink
        tblTrimRange.ColumnCount = 4
        tblTrimRange.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tblTrimRange.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        tblTrimRange.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tblTrimRange.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        tblTrimRange.Controls.Add(lblTrimStartCap, 0, 0)
        tblTrimRange.Controls.Add(spnTrimStart, 1, 0)
        tblTrimRange.Controls.Add(lblTrimEndCap, 2, 0)
        tblTrimRange.Controls.Add(spnTrimEnd, 3, 0)
        tblTrimRange.Dock = DockStyle.Fill
        tblTrimRange.Location = New Point(0, 0)
        tblTrimRange.Margin = New Padding(0)
        tblTrimRange.Name = "tblTrimRange"
        tblTrimRange.RowCount = 1
        tblTrimRange.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblTrimRange.Size = New Size(512, 28)
        tblTrimRange.TabIndex = 0
        ' 
        ' lblTrimStartCap
        ' 
        lblTrimStartCap.Anchor = AnchorStyles.Left
        lblTrimStartCap.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblTrimStartCap.Location = New Point(0, 6)
        lblTrimStartCap.Margin = New Padding(0, 0, 8, 0)
        lblTrimStartCap.Name = "lblTrimStartCap"
        lblTrimStartCap.Size = New Size(54, 15)
        lblTrimStartCap.TabIndex = 0
        lblTrimStartCap.Text = "開始秒:"
        ' 
        ' spnTrimStart
        ' 
        spnTrimStart.Dock = DockStyle.Fill
        spnTrimStart.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        spnTrimStart.Location = New Point(62, 3)
        spnTrimStart.Margin = New Padding(0, 3, 0, 3)
        spnTrimStart.Name = "spnTrimStart"
        spnTrimStart.Properties.Buttons.AddRange(New EditorButton() {New EditorButton(ButtonPredefines.Combo)})
        spnTrimStart.Properties.DisplayFormat.FormatString = "0.00 秒"
        spnTrimStart.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        spnTrimStart.Properties.EditFormat.FormatString = "0.00"
        spnTrimStart.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        spnTrimStart.Properties.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        spnTrimStart.Properties.IsFloatValue = True
        spnTrimStart.Properties.MaxValue = New Decimal(New Integer() {36000, 0, 0, 0})
        spnTrimStart.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        spnTrimStart.Size = New Size(185, 22)
        spnTrimStart.TabIndex = 1
        spnTrimStart.ToolTip = "動画の切り出し開始位置（秒）を指定します。変更してOKを押すとプレビューがその秒数のフレームへ更新されます。"
        spnTrimStart.ToolTipController = toolTipControllerSettings
        spnTrimStart.ToolTipTitle = "トリミング開始秒"
        ' 
        ' lblTrimEndCap
        ' 
        lblTrimEndCap.Anchor = AnchorStyles.Left
        lblTrimEndCap.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblTrimEndCap.Location = New Point(261, 6)
        lblTrimEndCap.Margin = New Padding(14, 0, 8, 0)
        lblTrimEndCap.Name = "lblTrimEndCap"
        lblTrimEndCap.Size = New Size(54, 15)
        lblTrimEndCap.TabIndex = 2
        lblTrimEndCap.Text = "終了秒:"
        ' 
        ' spnTrimEnd
        ' 
        spnTrimEnd.Dock = DockStyle.Fill
        spnTrimEnd.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        spnTrimEnd.Location = New Point(323, 3)
        spnTrimEnd.Margin = New Padding(0, 3, 0, 3)
        spnTrimEnd.Name = "spnTrimEnd"
        spnTrimEnd.Properties.Buttons.AddRange(New EditorButton() {New EditorButton(ButtonPredefines.Combo)})
        spnTrimEnd.Properties.DisplayFormat.FormatString = "0.00 秒"
        spnTrimEnd.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        spnTrimEnd.Properties.EditFormat.FormatString = "0.00"
        spnTrimEnd.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        spnTrimEnd.Properties.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        spnTrimEnd.Properties.IsFloatValue = True
        spnTrimEnd.Properties.MaxValue = New Decimal(New Integer() {36000, 0, 0, 0})
        spnTrimEnd.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        spnTrimEnd.Size = New Size(189, 22)
        spnTrimEnd.TabIndex = 3
        spnTrimEnd.ToolTip = "動画の切り出し終了位置（秒）を指定します（0.00秒のときは動画の末尾まで出力）。"
        spnTrimEnd.ToolTipController = toolTipControllerSettings
        spnTrimEnd.ToolTipTitle = "トリミング終了秒"
        ' 
        ' lblTrimHint
        ' 
        lblTrimHint.Appearance.Font = New Font("Yu Gothic UI", 8.25F, FontStyle.Regular)
        lblTrimHint.Appearance.ForeColor = Color.FromArgb(CByte(71), CByte(85), CByte(105))
        lblTrimHint.Appearance.Options.UseFont = True
        lblTrimHint.Appearance.Options.UseForeColor = True
        lblTrimHint.Appearance.Options.UseTextOptions = True
        lblTrimHint.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        lblTrimHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblTrimHint.Location = New Point(24, 168)
        lblTrimHint.Name = "lblTrimHint"
        lblTrimHint.Size = New Size(512, 16)
        lblTrimHint.StyleController = lcSettings
        lblTrimHint.TabIndex = 3
        lblTrimHint.Text = "※終了秒が 0.00 秒の場合は動画の末尾まで出力します。短く切り出すほど同容量でも高画質になります。"
        ' 
        ' lblCrossfadeValue
        ' 
        lblCrossfadeValue.Appearance.ForeColor = Color.FromArgb(CByte(51), CByte(65), CByte(85))
        lblCrossfadeValue.Appearance.Options.UseForeColor = True
        lblCrossfadeValue.Appearance.Options.UseTextOptions = True
        lblCrossfadeValue.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        lblCrossfadeValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblCrossfadeValue.Location = New Point(24, 192)
        lblCrossfadeValue.Name = "lblCrossfadeValue"
        lblCrossfadeValue.Size = New Size(512, 17)
        lblCrossfadeValue.StyleController = lcSettings
        lblCrossfadeValue.TabIndex = 4
        lblCrossfadeValue.Text = "ループ継ぎ目のなめらか接続: OFF（0.0 秒）"
        ' 
        ' trkCrossfade
        ' 
        trkCrossfade.EditValue = 0
        trkCrossfade.Location = New Point(24, 213)
        trkCrossfade.Name = "trkCrossfade"
        trkCrossfade.Properties.Maximum = 12
        trkCrossfade.Properties.Minimum = 0
        trkCrossfade.Properties.ShowValueToolTip = False
        trkCrossfade.Properties.TickFrequency = 1
        trkCrossfade.Size = New Size(512, 34)
        trkCrossfade.StyleController = lcSettings
        trkCrossfade.TabIndex = 5
        trkCrossfade.ToolTip = "0.1〜1.2秒を設定すると、先頭と末尾を滑らかに重ねて繰り返し再生時のつなぎ目を自然にします。"
        trkCrossfade.ToolTipController = toolTipControllerSettings
        trkCrossfade.ToolTipTitle = "ループ継ぎ目のなめらか接続（0〜1.2秒）"
        trkCrossfade.Value = 0
        ' 
        ' pnlOutputRow
        ' 
        pnlOutputRow.AutoSize = True
        pnlOutputRow.AutoSizeMode = AutoSizeMode.GrowAndShrink
        pnlOutputRow.BorderStyle = BorderStyles.NoBorder
        pnlOutputRow.Controls.Add(tblOutputRow)
        pnlOutputRow.Location = New Point(84, 294)
        pnlOutputRow.Name = "pnlOutputRow"
        pnlOutputRow.Size = New Size(452, 28)
        pnlOutputRow.TabIndex = 6
        ' 
        ' tblOutputRow
        ' 
        tblOutputRow.AutoSize = True
        tblOutputRow.AutoSizeMode = AutoSizeMode.GrowAndShrink
        tblOutputRow.ColumnCount = 2
        tblOutputRow.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        tblOutputRow.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tblOutputRow.Controls.Add(txtOutputPath, 0, 0)
        tblOutputRow.Controls.Add(btnBrowseOutput, 1, 0)
        tblOutputRow.Dock = DockStyle.Fill
        tblOutputRow.Location = New Point(0, 0)
        tblOutputRow.Margin = New Padding(0)
        tblOutputRow.Name = "tblOutputRow"
        tblOutputRow.RowCount = 1
        tblOutputRow.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblOutputRow.Size = New Size(452, 28)
        tblOutputRow.TabIndex = 0
        ' 
        ' txtOutputPath
        ' 
        txtOutputPath.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        txtOutputPath.Location = New Point(0, 3)
        txtOutputPath.Margin = New Padding(0, 3, 6, 3)
        txtOutputPath.Name = "txtOutputPath"
        txtOutputPath.Properties.NullValuePrompt = "動画読込時に「元動画名_header.webm」が自動設定されます"
        txtOutputPath.Properties.NullValuePromptShowForEmptyValue = True
        txtOutputPath.Size = New Size(366, 22)
        txtOutputPath.TabIndex = 0
        txtOutputPath.ToolTip = "書き出す .webm ファイルの保存先パスです。同じフォルダに拡張子 .webp のポスター画像も同時に生成されます。"
        txtOutputPath.ToolTipController = toolTipControllerSettings
        txtOutputPath.ToolTipTitle = "出力先ファイルパス"
        ' 
        ' btnBrowseOutput
        ' 
        btnBrowseOutput.Anchor = AnchorStyles.Right
        btnBrowseOutput.AutoSize = True
        btnBrowseOutput.Location = New Point(360, 0)
        btnBrowseOutput.Margin = New Padding(0)
        btnBrowseOutput.MinimumSize = New Size(92, 26)
        btnBrowseOutput.Name = "btnBrowseOutput"
        btnBrowseOutput.Padding = New Padding(10, 2, 10, 2)
        btnBrowseOutput.Size = New Size(92, 28)
        btnBrowseOutput.TabIndex = 1
        btnBrowseOutput.Text = "参照..."
        btnBrowseOutput.ToolTip = "変換後の WebM 動画とポスター WebP 画像を保存するフォルダとファイル名を指定します。"
        btnBrowseOutput.ToolTipController = toolTipControllerSettings
        btnBrowseOutput.ToolTipTitle = "保存先フォルダ・ファイル名を指定"
        ' 
        ' lblOutputHint
        ' 
        lblOutputHint.Appearance.Font = New Font("Yu Gothic UI", 8.25F, FontStyle.Regular)
        lblOutputHint.Appearance.ForeColor = Color.FromArgb(CByte(71), CByte(85), CByte(105))
        lblOutputHint.Appearance.Options.UseFont = True
        lblOutputHint.Appearance.Options.UseForeColor = True
        lblOutputHint.Appearance.Options.UseTextOptions = True
        lblOutputHint.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        lblOutputHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblOutputHint.Location = New Point(24, 328)
        lblOutputHint.Name = "lblOutputHint"
        lblOutputHint.Size = New Size(512, 16)
        lblOutputHint.StyleController = lcSettings
        lblOutputHint.TabIndex = 7
        lblOutputHint.Text = "※同じフォルダに同名の軽量ポスター画像（.webp）も同時生成されます。"
        ' 
        ' rootSettings
        ' 
        rootSettings.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.True
        rootSettings.GroupBordersVisible = False
        rootSettings.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {grpCodecAudio, grpTrimLoop, grpOutputPath, emptySpaceSettings})
        rootSettings.Name = "rootSettings"
        rootSettings.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 10, 6)
        rootSettings.Size = New Size(560, 412)
        rootSettings.TextVisible = False
        ' 
        ' grpCodecAudio
        ' 
        grpCodecAudio.AppearanceGroup.Font = New Font("Yu Gothic UI", 9F, FontStyle.Bold)
        grpCodecAudio.AppearanceGroup.Options.UseFont = True
        grpCodecAudio.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {lciCodec, lciRemoveAudio})
        grpCodecAudio.Location = New Point(0, 0)
        grpCodecAudio.Name = "grpCodecAudio"
        grpCodecAudio.Size = New Size(536, 98)
        grpCodecAudio.Text = "映像方式 ＆ 音声処理"
        ' 
        ' lciCodec
        ' 
        lciCodec.Control = cmbCodec
        lciCodec.Location = New Point(0, 0)
        lciCodec.Name = "lciCodec"
        lciCodec.Size = New Size(512, 28)
        lciCodec.Text = "映像方式:"
        ' 
        ' lciRemoveAudio
        ' 
        lciRemoveAudio.Control = chkRemoveAudio
        lciRemoveAudio.Location = New Point(0, 28)
        lciRemoveAudio.Name = "lciRemoveAudio"
        lciRemoveAudio.Size = New Size(512, 28)
        lciRemoveAudio.TextSize = New Size(0, 0)
        lciRemoveAudio.TextVisible = False
        ' 
        ' grpTrimLoop
        ' 
        grpTrimLoop.AppearanceGroup.Font = New Font("Yu Gothic UI", 9F, FontStyle.Bold)
        grpTrimLoop.AppearanceGroup.Options.UseFont = True
        grpTrimLoop.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {lciTrimRange, lciTrimHint, lciCrossfadeLabel, lciCrossfade})
        grpTrimLoop.Location = New Point(0, 98)
        grpTrimLoop.Name = "grpTrimLoop"
        grpTrimLoop.Size = New Size(536, 158)
        grpTrimLoop.Text = "トリミング範囲 ＆ ループ継ぎ目のなめらか接続"
        ' 
        ' lciTrimRange
        ' 
        lciTrimRange.Control = pnlTrimRange
        lciTrimRange.Location = New Point(0, 0)
        lciTrimRange.Name = "lciTrimRange"
        lciTrimRange.Size = New Size(512, 34)
        lciTrimRange.TextSize = New Size(0, 0)
        lciTrimRange.TextVisible = False
        ' 
        ' lciTrimHint
        ' 
        lciTrimHint.Control = lblTrimHint
        lciTrimHint.Location = New Point(0, 34)
        lciTrimHint.Name = "lciTrimHint"
        lciTrimHint.Size = New Size(512, 22)
        lciTrimHint.TextSize = New Size(0, 0)
        lciTrimHint.TextVisible = False
        ' 
        ' lciCrossfadeLabel
        ' 
        lciCrossfadeLabel.Control = lblCrossfadeValue
        lciCrossfadeLabel.Location = New Point(0, 56)
        lciCrossfadeLabel.Name = "lciCrossfadeLabel"
        lciCrossfadeLabel.Size = New Size(512, 22)
        lciCrossfadeLabel.TextSize = New Size(0, 0)
        lciCrossfadeLabel.TextVisible = False
        ' 
        ' lciCrossfade
        ' 
        lciCrossfade.Control = trkCrossfade
        lciCrossfade.Location = New Point(0, 78)
        lciCrossfade.Name = "lciCrossfade"
        lciCrossfade.Size = New Size(512, 40)
        lciCrossfade.TextSize = New Size(0, 0)
        lciCrossfade.TextVisible = False
        ' 
        ' grpOutputPath
        ' 
        grpOutputPath.AppearanceGroup.Font = New Font("Yu Gothic UI", 9F, FontStyle.Bold)
        grpOutputPath.AppearanceGroup.Options.UseFont = True
        grpOutputPath.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {lciOutputRow, lciOutputHint})
        grpOutputPath.Location = New Point(0, 256)
        grpOutputPath.Name = "grpOutputPath"
        grpOutputPath.Size = New Size(536, 98)
        grpOutputPath.Text = "保存先フォルダ ＆ ファイルパス詳細指定"
        ' 
        ' lciOutputRow
        ' 
        lciOutputRow.Control = pnlOutputRow
        lciOutputRow.Location = New Point(0, 0)
        lciOutputRow.Name = "lciOutputRow"
        lciOutputRow.Size = New Size(512, 34)
        lciOutputRow.Text = "保存先:"
        ' 
        ' lciOutputHint
        ' 
        lciOutputHint.Control = lblOutputHint
        lciOutputHint.Location = New Point(0, 34)
        lciOutputHint.Name = "lciOutputHint"
        lciOutputHint.Size = New Size(512, 22)
        lciOutputHint.TextSize = New Size(0, 0)
        lciOutputHint.TextVisible = False
        ' 
        ' emptySpaceSettings
        ' 
        emptySpaceSettings.AllowHotTrack = False
        emptySpaceSettings.Location = New Point(0, 354)
        emptySpaceSettings.Name = "emptySpaceSettings"
        emptySpaceSettings.Size = New Size(536, 42)
        emptySpaceSettings.TextSize = New Size(0, 0)
        ' 
        ' pnlBottom
        ' 
        pnlBottom.BorderStyle = BorderStyles.NoBorder
        pnlBottom.Controls.Add(btnCancel)
        pnlBottom.Controls.Add(btnOk)
        pnlBottom.Controls.Add(btnResetDefaults)
        pnlBottom.Dock = DockStyle.Bottom
        pnlBottom.Location = New Point(0, 412)
        pnlBottom.Name = "pnlBottom"
        pnlBottom.Size = New Size(560, 52)
        pnlBottom.TabIndex = 1
        ' 
        ' btnResetDefaults
        ' 
        btnResetDefaults.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        btnResetDefaults.Location = New Point(14, 10)
        btnResetDefaults.Name = "btnResetDefaults"
        btnResetDefaults.Size = New Size(172, 32)
        btnResetDefaults.TabIndex = 0
        btnResetDefaults.Text = "詳細設定を初期値へ"
        ' 
        ' btnOk
        ' 
        btnOk.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnOk.Appearance.Font = New Font("Yu Gothic UI", 9F, FontStyle.Bold)
        btnOk.Appearance.Options.UseFont = True
        btnOk.Location = New Point(334, 10)
        btnOk.Name = "btnOk"
        btnOk.Size = New Size(100, 32)
        btnOk.TabIndex = 1
        btnOk.Text = "OK"
        ' 
        ' btnCancel
        ' 
        btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.DialogResult = DialogResult.Cancel
        btnCancel.Location = New Point(442, 10)
        btnCancel.Name = "btnCancel"
        btnCancel.Size = New Size(104, 32)
        btnCancel.TabIndex = 2
        btnCancel.Text = "キャンセル"
        ' 
        ' SettingsDialog
        ' 
        AcceptButton = btnOk
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        CancelButton = btnCancel
        ClientSize = New Size(560, 464)
        Controls.Add(lcSettings)
        Controls.Add(pnlBottom)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "SettingsDialog"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Text = "詳細設定"
        CType(lcSettings, ComponentModel.ISupportInitialize).EndInit()
        lcSettings.ResumeLayout(False)
        CType(cmbCodec.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(pnlTrimRange, ComponentModel.ISupportInitialize).EndInit()
        pnlTrimRange.ResumeLayout(False)
        pnlTrimRange.PerformLayout()
        tblTrimRange.ResumeLayout(False)
        tblTrimRange.PerformLayout()
        CType(spnTrimStart.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(spnTrimEnd.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(trkCrossfade.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(trkCrossfade, ComponentModel.ISupportInitialize).EndInit()
        CType(chkRemoveAudio.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(pnlOutputRow, ComponentModel.ISupportInitialize).EndInit()
        pnlOutputRow.ResumeLayout(False)
        pnlOutputRow.PerformLayout()
        tblOutputRow.ResumeLayout(False)
        tblOutputRow.PerformLayout()
        CType(txtOutputPath.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(rootSettings, ComponentModel.ISupportInitialize).EndInit()
        CType(grpCodecAudio, ComponentModel.ISupportInitialize).EndInit()
        CType(lciCodec, ComponentModel.ISupportInitialize).EndInit()
        CType(lciRemoveAudio, ComponentModel.ISupportInitialize).EndInit()
        CType(grpTrimLoop, ComponentModel.ISupportInitialize).EndInit()
        CType(lciTrimRange, ComponentModel.ISupportInitialize).EndInit()
        CType(lciTrimHint, ComponentModel.ISupportInitialize).EndInit()
        CType(lciCrossfadeLabel, ComponentModel.ISupportInitialize).EndInit()
        CType(lciCrossfade, ComponentModel.ISupportInitialize).EndInit()
        CType(grpOutputPath, ComponentModel.ISupportInitialize).EndInit()
        CType(lciOutputRow, ComponentModel.ISupportInitialize).EndInit()
        CType(lciOutputHint, ComponentModel.ISupportInitialize).EndInit()
        CType(emptySpaceSettings, ComponentModel.ISupportInitialize).EndInit()
        CType(pnlBottom, ComponentModel.ISupportInitialize).EndInit()
        pnlBottom.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents toolTipControllerSettings As DevExpress.Utils.ToolTipController
    Friend WithEvents lcSettings As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents cmbCodec As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents chkRemoveAudio As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents pnlTrimRange As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblTrimRange As TableLayoutPanel
    Friend WithEvents lblTrimStartCap As DevExpress.XtraEditors.LabelControl
    Friend WithEvents spnTrimStart As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblTrimEndCap As DevExpress.XtraEditors.LabelControl
    Friend WithEvents spnTrimEnd As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblTrimHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCrossfadeValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents trkCrossfade As DevExpress.XtraEditors.TrackBarControl
    Friend WithEvents pnlOutputRow As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblOutputRow As TableLayoutPanel
    Friend WithEvents txtOutputPath As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnBrowseOutput As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblOutputHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents rootSettings As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents grpCodecAudio As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents lciCodec As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lciRemoveAudio As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents grpTrimLoop As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents lciTrimRange As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lciTrimHint As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lciCrossfadeLabel As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lciCrossfade As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents grpOutputPath As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents lciOutputRow As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lciOutputHint As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents emptySpaceSettings As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents pnlBottom As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnResetDefaults As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
End Class
