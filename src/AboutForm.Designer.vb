<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AboutForm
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        pnlCard = New DevExpress.XtraEditors.PanelControl()
        picLogo = New DevExpress.XtraEditors.PictureEdit()
        lblProductName = New DevExpress.XtraEditors.LabelControl()
        lblVersion = New DevExpress.XtraEditors.LabelControl()
        lblDescription = New DevExpress.XtraEditors.LabelControl()
        sepDivider = New DevExpress.XtraEditors.SeparatorControl()
        lblCredit = New DevExpress.XtraEditors.LabelControl()
        lblCopyright = New DevExpress.XtraEditors.LabelControl()
        btnCheckUpdate = New DevExpress.XtraEditors.SimpleButton()
        btnOfficialSite = New DevExpress.XtraEditors.SimpleButton()
        btnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(pnlCard, ComponentModel.ISupportInitialize).BeginInit()
        pnlCard.SuspendLayout()
        CType(picLogo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(sepDivider, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' pnlCard
        ' 
        pnlCard.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        pnlCard.Controls.Add(lblCopyright)
        pnlCard.Controls.Add(lblCredit)
        pnlCard.Controls.Add(sepDivider)
        pnlCard.Controls.Add(lblDescription)
        pnlCard.Controls.Add(lblVersion)
        pnlCard.Controls.Add(lblProductName)
        pnlCard.Controls.Add(picLogo)
        pnlCard.Location = New Point(16, 16)
        pnlCard.Name = "pnlCard"
        pnlCard.Size = New Size(536, 214)
        pnlCard.TabIndex = 0
        ' 
        ' picLogo
        ' 
        picLogo.Location = New Point(18, 18)
        picLogo.Name = "picLogo"
        picLogo.Properties.AllowFocused = False
        picLogo.Properties.Appearance.BackColor = Color.Transparent
        picLogo.Properties.Appearance.Options.UseBackColor = True
        picLogo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        picLogo.Properties.ReadOnly = True
        picLogo.Properties.ShowMenu = False
        picLogo.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
        picLogo.Size = New Size(52, 52)
        picLogo.TabIndex = 0
        ' 
        ' lblProductName
        ' 
        lblProductName.Appearance.Font = New Font("Yu Gothic UI", 11.25F, FontStyle.Bold)
        lblProductName.Appearance.ForeColor = Color.FromArgb(CByte(27), CByte(58), CByte(92))
        lblProductName.Appearance.Options.UseFont = True
        lblProductName.Appearance.Options.UseForeColor = True
        lblProductName.Appearance.Options.UseTextOptions = True
        lblProductName.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        lblProductName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblProductName.Location = New Point(84, 18)
        lblProductName.Name = "lblProductName"
        lblProductName.Size = New Size(434, 42)
        lblProductName.TabIndex = 1
        lblProductName.Text = "ヘッダー動画 目標容量WebM変換スタジオ by WELDALIA"
        ' 
        ' lblVersion
        ' 
        lblVersion.Appearance.Font = New Font("Yu Gothic UI", 9F, FontStyle.Bold)
        lblVersion.Appearance.ForeColor = Color.FromArgb(CByte(43), CByte(91), CByte(158))
        lblVersion.Appearance.Options.UseFont = True
        lblVersion.Appearance.Options.UseForeColor = True
        lblVersion.Location = New Point(84, 62)
        lblVersion.Name = "lblVersion"
        lblVersion.Size = New Size(100, 15)
        lblVersion.TabIndex = 2
        lblVersion.Text = "バージョン 1.0.0"
        ' 
        ' lblDescription
        ' 
        lblDescription.Appearance.Font = New Font("Yu Gothic UI", 8.75F, FontStyle.Regular)
        lblDescription.Appearance.ForeColor = Color.FromArgb(CByte(51), CByte(65), CByte(85))
        lblDescription.Appearance.Options.UseFont = True
        lblDescription.Appearance.Options.UseForeColor = True
        lblDescription.Appearance.Options.UseTextOptions = True
        lblDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        lblDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblDescription.Location = New Point(20, 88)
        lblDescription.Name = "lblDescription"
        lblDescription.Size = New Size(496, 52)
        lblDescription.TabIndex = 3
        lblDescription.Text = "Webサイトのファーストビュー・ヘッダー背景動画を、指定した目標容量を超えないよう高画質な WebM 動画に圧縮し、軽量な WebP ポスター画像と貼り付け用の <video> HTML コードを一括で作成する無料デスクトップツールです。"
        ' 
        ' sepDivider
        ' 
        sepDivider.LineColor = Color.FromArgb(CByte(226), CByte(232), CByte(240))
        sepDivider.Location = New Point(20, 148)
        sepDivider.Name = "sepDivider"
        sepDivider.Size = New Size(496, 8)
        sepDivider.TabIndex = 4
        ' 
        ' lblCredit
        ' 
        lblCredit.Appearance.Font = New Font("Yu Gothic UI", 8.75F, FontStyle.Bold)
        lblCredit.Appearance.ForeColor = Color.FromArgb(CByte(27), CByte(58), CByte(92))
        lblCredit.Appearance.Options.UseFont = True
        lblCredit.Appearance.Options.UseForeColor = True
        lblCredit.Location = New Point(20, 162)
        lblCredit.Name = "lblCredit"
        lblCredit.Size = New Size(340, 15)
        lblCredit.TabIndex = 5
        lblCredit.Text = "提供：HP作成ソフト WELDALIA（https://weldalia-web.example/）"
        ' 
        ' lblCopyright
        ' 
        lblCopyright.Appearance.Font = New Font("Yu Gothic UI", 8.25F, FontStyle.Regular)
        lblCopyright.Appearance.ForeColor = Color.FromArgb(CByte(71), CByte(85), CByte(105))
        lblCopyright.Appearance.Options.UseFont = True
        lblCopyright.Appearance.Options.UseForeColor = True
        lblCopyright.Location = New Point(20, 184)
        lblCopyright.Name = "lblCopyright"
        lblCopyright.Size = New Size(340, 15)
        lblCopyright.TabIndex = 6
        lblCopyright.Text = "Copyright © WELDALIA All Rights Reserved."
        ' 
        ' btnCheckUpdate
        ' 
        btnCheckUpdate.Location = New Point(16, 244)
        btnCheckUpdate.Name = "btnCheckUpdate"
        btnCheckUpdate.Size = New Size(152, 32)
        btnCheckUpdate.TabIndex = 1
        btnCheckUpdate.Text = "最新版を確認"
        ' 
        ' btnOfficialSite
        ' 
        btnOfficialSite.Location = New Point(176, 244)
        btnOfficialSite.Name = "btnOfficialSite"
        btnOfficialSite.Size = New Size(224, 32)
        btnOfficialSite.TabIndex = 2
        btnOfficialSite.Text = "WELDALIA公式サイトを開く"
        ' 
        ' btnClose
        ' 
        btnClose.Appearance.Font = New Font("Yu Gothic UI", 9F, FontStyle.Bold)
        btnClose.Appearance.Options.UseFont = True
        btnClose.DialogResult = DialogResult.OK
        btnClose.Location = New Point(448, 244)
        btnClose.Name = "btnClose"
        btnClose.Size = New Size(104, 32)
        btnClose.TabIndex = 3
        btnClose.Text = "閉じる"
        ' 
        ' AboutForm
        ' 
        AcceptButton = btnClose
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        CancelButton = btnClose
        ClientSize = New Size(568, 292)
        Controls.Add(btnClose)
        Controls.Add(btnOfficialSite)
        Controls.Add(btnCheckUpdate)
        Controls.Add(pnlCard)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "AboutForm"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Text = "バージョン情報"
        CType(pnlCard, ComponentModel.ISupportInitialize).EndInit()
        pnlCard.ResumeLayout(False)
        pnlCard.PerformLayout()
        CType(picLogo.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(sepDivider, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents pnlCard As DevExpress.XtraEditors.PanelControl
    Friend WithEvents picLogo As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents lblProductName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblVersion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents sepDivider As DevExpress.XtraEditors.SeparatorControl
    Friend WithEvents lblCredit As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCopyright As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnCheckUpdate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOfficialSite As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton
End Class
