<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FfmpegSetupDialog
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlCard = New DevExpress.XtraEditors.PanelControl()
        Me.lblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblMessage = New DevExpress.XtraEditors.LabelControl()
        Me.lblStatus = New DevExpress.XtraEditors.LabelControl()
        Me.prgSetup = New DevExpress.XtraEditors.ProgressBarControl()
        Me.lblError = New DevExpress.XtraEditors.LabelControl()
        Me.pnlFooter = New DevExpress.XtraEditors.PanelControl()
        Me.btnStartSetup = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancelOrClose = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.pnlCard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCard.SuspendLayout()
        CType(Me.prgSetup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCard
        '
        Me.pnlCard.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        Me.pnlCard.Controls.Add(Me.lblError)
        Me.pnlCard.Controls.Add(Me.prgSetup)
        Me.pnlCard.Controls.Add(Me.lblStatus)
        Me.pnlCard.Controls.Add(Me.lblMessage)
        Me.pnlCard.Controls.Add(Me.lblTitle)
        Me.pnlCard.Location = New System.Drawing.Point(16, 16)
        Me.pnlCard.Name = "pnlCard"
        Me.pnlCard.Size = New System.Drawing.Size(488, 256)
        Me.pnlCard.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(27, 58, 92)
        Me.lblTitle.Appearance.Options.UseFont = True
        Me.lblTitle.Appearance.Options.UseForeColor = True
        Me.lblTitle.Location = New System.Drawing.Point(20, 18)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(260, 19)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "動画変換エンジンを準備します"
        '
        'lblMessage
        '
        Me.lblMessage.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lblMessage.Appearance.ForeColor = System.Drawing.Color.FromArgb(51, 65, 85)
        Me.lblMessage.Appearance.Options.UseFont = True
        Me.lblMessage.Appearance.Options.UseForeColor = True
        Me.lblMessage.Appearance.Options.UseTextOptions = True
        Me.lblMessage.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblMessage.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblMessage.Location = New System.Drawing.Point(20, 44)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(448, 58)
        Me.lblMessage.TabIndex = 1
        Me.lblMessage.Text = "動画を変換するためのエンジン（FFmpeg）を準備します。下のボタンを押すと、配布サイト gyan.dev から約110MBをダウンロードして自動でセットアップします（初回のみ）。"
        '
        'lblStatus
        '
        Me.lblStatus.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.75!, System.Drawing.FontStyle.Bold)
        Me.lblStatus.Appearance.ForeColor = System.Drawing.Color.FromArgb(27, 58, 92)
        Me.lblStatus.Appearance.Options.UseFont = True
        Me.lblStatus.Appearance.Options.UseForeColor = True
        Me.lblStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblStatus.Location = New System.Drawing.Point(20, 110)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(448, 20)
        Me.lblStatus.TabIndex = 2
        Me.lblStatus.Text = "ボタンを押すと自動準備を開始します。"
        '
        'prgSetup
        '
        Me.prgSetup.Location = New System.Drawing.Point(20, 134)
        Me.prgSetup.Name = "prgSetup"
        Me.prgSetup.Properties.Maximum = 100
        Me.prgSetup.Properties.Minimum = 0
        Me.prgSetup.Properties.PercentView = True
        Me.prgSetup.Properties.ShowTitle = True
        Me.prgSetup.Size = New System.Drawing.Size(448, 24)
        Me.prgSetup.TabIndex = 3
        '
        'lblError
        '
        Me.lblError.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Regular)
        Me.lblError.Appearance.ForeColor = System.Drawing.Color.FromArgb(185, 28, 28)
        Me.lblError.Appearance.Options.UseFont = True
        Me.lblError.Appearance.Options.UseForeColor = True
        Me.lblError.Appearance.Options.UseTextOptions = True
        Me.lblError.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblError.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblError.Location = New System.Drawing.Point(20, 166)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(448, 78)
        Me.lblError.TabIndex = 4
        Me.lblError.Text = ""
        Me.lblError.Visible = False
        '
        'pnlFooter
        '
        Me.pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlFooter.Controls.Add(Me.btnCancelOrClose)
        Me.pnlFooter.Controls.Add(Me.btnStartSetup)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(0, 284)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(520, 56)
        Me.pnlFooter.TabIndex = 1
        '
        'btnStartSetup
        '
        Me.btnStartSetup.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnStartSetup.Appearance.Options.UseFont = True
        Me.btnStartSetup.Location = New System.Drawing.Point(16, 11)
        Me.btnStartSetup.Name = "btnStartSetup"
        Me.btnStartSetup.Size = New System.Drawing.Size(296, 34)
        Me.btnStartSetup.TabIndex = 0
        Me.btnStartSetup.Text = "動画変換エンジンを自動準備する"
        '
        'btnCancelOrClose
        '
        Me.btnCancelOrClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelOrClose.Location = New System.Drawing.Point(394, 11)
        Me.btnCancelOrClose.Name = "btnCancelOrClose"
        Me.btnCancelOrClose.Size = New System.Drawing.Size(110, 34)
        Me.btnCancelOrClose.TabIndex = 1
        Me.btnCancelOrClose.Text = "キャンセル"
        '
        'FfmpegSetupDialog
        '
        Me.AcceptButton = Me.btnStartSetup
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancelOrClose
        Me.ClientSize = New System.Drawing.Size(520, 340)
        Me.Controls.Add(Me.pnlCard)
        Me.Controls.Add(Me.pnlFooter)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FfmpegSetupDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "動画変換エンジンの準備"
        CType(Me.pnlCard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCard.ResumeLayout(False)
        Me.pnlCard.PerformLayout()
        CType(Me.prgSetup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents pnlCard As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblMessage As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents prgSetup As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents lblError As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnStartSetup As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancelOrClose As DevExpress.XtraEditors.SimpleButton

End Class
