<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConversionLogDialog
    Inherits DevExpress.XtraEditors.XtraForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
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
        pnlMain = New DevExpress.XtraEditors.PanelControl()
        lblHeader = New DevExpress.XtraEditors.LabelControl()
        memoLog = New DevExpress.XtraEditors.MemoEdit()
        pnlFooter = New DevExpress.XtraEditors.PanelControl()
        btnCopyAll = New DevExpress.XtraEditors.SimpleButton()
        btnSaveFile = New DevExpress.XtraEditors.SimpleButton()
        btnClearLog = New DevExpress.XtraEditors.SimpleButton()
        btnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(pnlMain, System.ComponentModel.ISupportInitialize).BeginInit()
        pnlMain.SuspendLayout()
        CType(memoLog.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(pnlFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        pnlFooter.SuspendLayout()
        SuspendLayout()
        ' 
        ' pnlMain
        ' 
        pnlMain.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlMain.Controls.Add(memoLog)
        pnlMain.Controls.Add(lblHeader)
        pnlMain.Dock = DockStyle.Fill
        pnlMain.Location = New Point(0, 0)
        pnlMain.Name = "pnlMain"
        pnlMain.Padding = New Padding(12, 10, 12, 10)
        pnlMain.Size = New Size(740, 388)
        pnlMain.TabIndex = 0
        ' 
        ' lblHeader
        ' 
        lblHeader.Appearance.Font = New Font("Yu Gothic UI", 9F, FontStyle.Bold)
        lblHeader.Appearance.Options.UseFont = True
        lblHeader.Dock = DockStyle.Top
        lblHeader.Location = New Point(12, 10)
        lblHeader.Name = "lblHeader"
        lblHeader.Padding = New Padding(0, 0, 0, 6)
        lblHeader.Size = New Size(716, 22)
        lblHeader.TabIndex = 0
        lblHeader.Text = "動画変換の処理履歴ログ"
        ' 
        ' memoLog
        ' 
        memoLog.Dock = DockStyle.Fill
        memoLog.Location = New Point(12, 32)
        memoLog.Name = "memoLog"
        memoLog.Properties.Appearance.Font = New Font("Consolas", 8.75F, FontStyle.Regular)
        memoLog.Properties.Appearance.Options.UseFont = True
        memoLog.Properties.NullValuePrompt = "ログはまだありません。動画の読み込みや書き出しを実行すると履歴がここに記録されます。"
        memoLog.Properties.NullValuePromptShowForEmptyValue = True
        memoLog.Properties.[ReadOnly] = True
        memoLog.Properties.ScrollBars = ScrollBars.Both
        memoLog.Properties.WordWrap = False
        memoLog.Size = New Size(716, 346)
        memoLog.TabIndex = 1
        ' 
        ' pnlFooter
        ' 
        pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlFooter.Controls.Add(btnClose)
        pnlFooter.Controls.Add(btnClearLog)
        pnlFooter.Controls.Add(btnSaveFile)
        pnlFooter.Controls.Add(btnCopyAll)
        pnlFooter.Dock = DockStyle.Bottom
        pnlFooter.Location = New Point(0, 388)
        pnlFooter.Name = "pnlFooter"
        pnlFooter.Size = New Size(740, 52)
        pnlFooter.TabIndex = 1
        ' 
        ' btnCopyAll
        ' 
        btnCopyAll.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        btnCopyAll.Location = New Point(12, 10)
        btnCopyAll.Name = "btnCopyAll"
        btnCopyAll.Size = New Size(142, 32)
        btnCopyAll.TabIndex = 0
        btnCopyAll.Text = "すべてコピー"
        ' 
        ' btnSaveFile
        ' 
        btnSaveFile.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        btnSaveFile.Location = New Point(162, 10)
        btnSaveFile.Name = "btnSaveFile"
        btnSaveFile.Size = New Size(166, 32)
        btnSaveFile.TabIndex = 1
        btnSaveFile.Text = "ファイルに保存..."
        ' 
        ' btnClearLog
        ' 
        btnClearLog.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        btnClearLog.Location = New Point(336, 10)
        btnClearLog.Name = "btnClearLog"
        btnClearLog.Size = New Size(140, 32)
        btnClearLog.TabIndex = 2
        btnClearLog.Text = "ログをクリア"
        ' 
        ' btnClose
        ' 
        btnClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnClose.Appearance.Font = New Font("Yu Gothic UI", 9F, FontStyle.Bold)
        btnClose.Appearance.Options.UseFont = True
        btnClose.DialogResult = DialogResult.OK
        btnClose.Location = New Point(624, 10)
        btnClose.Name = "btnClose"
        btnClose.Size = New Size(104, 32)
        btnClose.TabIndex = 3
        btnClose.Text = "閉じる"
        ' 
        ' ConversionLogDialog
        ' 
        AcceptButton = btnClose
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        CancelButton = btnClose
        ClientSize = New Size(740, 440)
        Controls.Add(pnlMain)
        Controls.Add(pnlFooter)
        MinimizeBox = False
        MinimumSize = New Size(560, 320)
        Name = "ConversionLogDialog"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Text = "変換ログ"
        CType(pnlMain, System.ComponentModel.ISupportInitialize).EndInit()
        pnlMain.ResumeLayout(False)
        pnlMain.PerformLayout()
        CType(memoLog.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(pnlFooter, System.ComponentModel.ISupportInitialize).EndInit()
        pnlFooter.ResumeLayout(False)
        ResumeLayout(False)
    End Sub
    Friend WithEvents pnlMain As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents memoLog As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnCopyAll As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSaveFile As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnClearLog As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton
End Class
