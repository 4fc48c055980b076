' A modal form that edits a clone of the caller's conversion options. The constructor copies the
' options, fills the controls from them, and sets trim limits and enabled state from the optional
' source video. The trim, crossfade, codec, audio and output values go back into the clone only
' when OK passes the trim-length check. The browse button builds a .webm path, seeding the save
' dialog from the current text, then the remembered output folder, then the input folder. Callers
' read ResultOptions once ShowDialog returns OK.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports WebHeaderVideoOptimizer.Models
Imports WebHeaderVideoOptimizer.Services

Public Class SettingsDialog
    Inherits XtraForm

    Private ReadOnly _source As VideoSourceInfo
    Private ReadOnly _lastInputDir As String
    Private ReadOnly _lastOutputDir As String
    Private _appIcon As System.Drawing.Icon = Nothing
    ''' <summary>
    ''' Holds a clone, so cancelling leaves the caller's object untouched; btnOk_Click is the only
    ''' code that writes to it.
    ''' </summary>
    Private _editedOptions As ConvertOptions

    ''' <summary>
    ''' Returns that same clone; after a cancel it still carries the values it was built with.
    ''' </summary>
    Public ReadOnly Property ResultOptions As ConvertOptions
        Get
            Return _editedOptions
        End Get
    End Property

    Public Sub New()
        ' Passes default options and no source video, so the trim and output controls start
        ' disabled.
        Me.New(New ConvertOptions(), Nothing, String.Empty, String.Empty)
    End Sub

    Public Sub New(
        currentOptions As ConvertOptions,
        sourceInfo As VideoSourceInfo,
        lastInputDirectory As String,
        lastOutputDirectory As String)
        InitializeComponent()
        _source = sourceInfo
        ' Null directories become empty strings, so the browse fallbacks treat them as absent.
        _lastInputDir = If(lastInputDirectory, String.Empty)
        _lastOutputDir = If(lastOutputDirectory, String.Empty)

        _editedOptions = If(currentOptions IsNot Nothing,
            currentOptions.Clone(),
            New ConvertOptions())

        ' Kept in a field so the Disposed handler can release it.
        _appIcon = AppIconHelper.LoadAppIcon()
        If _appIcon IsNot Nothing Then
            Me.Icon = _appIcon
        End If

        SvgIconProvider.ApplyToButton(Me.btnBrowseOutput, SvgIconKey.SaveDestination, 15)
        SvgIconProvider.ApplyToButton(Me.btnResetDefaults, SvgIconKey.ResetSettings, 15)

        ' Must run after InitializeComponent and after _source is assigned, because it reads
        ' _source for limits and enabled state.
        LoadOptionsToUi(_editedOptions)

        LockRowPanelHeight(Me.pnlTrimRange, Me.tblTrimRange)
        LockRowPanelHeight(Me.pnlOutputRow, Me.tblOutputRow)
    End Sub

    Private Sub SettingsDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormLocationHelper.ApplyChildFormLocation(Me, MyBase.Owner)
    End Sub

    Private Sub SettingsDialog_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        If _appIcon IsNot Nothing Then
            _appIcon.Dispose()
            _appIcon = Nothing
        End If
    End Sub

    Private Sub LoadOptionsToUi(opts As ConvertOptions)
        ' Index 1 means AV1 and every other codec maps to index 0, mirroring the reverse mapping
        ' in btnOk_Click.
        Me.cmbCodec.SelectedIndex = If(opts.Codec = VideoCodecType.Av1, 1, 0)
        Me.chkRemoveAudio.Checked = opts.RemoveAudio
        ' The limit is the duration rounded to two decimals and at least 0.1, e.g. 12.3456 s gives
        ' 12.35; with no known duration it is 36000 seconds.
        Dim maxTrimSeconds = If(_source IsNot Nothing AndAlso _source.DurationSec > 0.0,
            CDec(Math.Max(0.1, Math.Round(_source.DurationSec, 2))),
            CDec(36000))
        Me.spnTrimStart.Properties.MaxValue = maxTrimSeconds
        Me.spnTrimEnd.Properties.MaxValue = maxTrimSeconds
        ' Both values are clamped into 0 to the limit before assignment, so they never exceed the
        ' MaxValue set just above.
        Dim startVal As Decimal = CDec(Math.Max(0.0, Math.Min(CDbl(maxTrimSeconds), Math.Round(opts.TrimStartSec, 2))))
        Dim endVal As Decimal = CDec(Math.Max(0.0, Math.Min(CDbl(maxTrimSeconds), Math.Round(opts.TrimEndSec, 2))))
        Me.spnTrimStart.Value = startVal
        Me.spnTrimEnd.Value = endVal
        If _source IsNot Nothing Then
            Me.lblTrimHint.Text = String.Format(System.Globalization.CultureInfo.InvariantCulture, "※現在の元動画の長さは {0:F2} 秒です。終了秒が 0.00 秒の場合は末尾まで出力します。", _source.DurationSec)
        Else
            Me.lblTrimHint.Text = "※トリミング範囲と保存先は、動画を読み込むと指定できます。"
        End If
        ' Without a source the saved values are still loaded, but the user cannot change them.
        Dim canEditOutputSettings As Boolean = (_source IsNot Nothing)
        Me.spnTrimStart.Enabled = canEditOutputSettings
        Me.spnTrimEnd.Enabled = canEditOutputSettings
        Me.txtOutputPath.Enabled = canEditOutputSettings
        Me.btnBrowseOutput.Enabled = canEditOutputSettings

        ' The track bar counts tenths of a second from 0 to 12, e.g. 0.8 s gives 8 ticks and 2.0 s
        ' is clamped to 12 (1.2 s).
        Dim crossfadeTicks = Math.Max(0, Math.Min(12, CInt(opts.LoopCrossfadeSec * 10)))
        Me.trkCrossfade.Value = crossfadeTicks
        UpdateCrossfadeLabel()

        Me.txtOutputPath.Text = If(opts.OutputWebmPath, String.Empty)
    End Sub

    Private Sub UpdateCrossfadeLabel()
        ' Only tick 0 gives 0.0 and shows OFF; one tick already gives 0.1 s, which is above the
        ' 0.04 threshold.
        Dim sec = Math.Round(Me.trkCrossfade.Value * 0.1, 1)
        If sec <= 0.04 Then
            Me.lblCrossfadeValue.Text = "ループ継ぎ目のなめらか接続: OFF（0.0 秒）"
        Else
            Me.lblCrossfadeValue.Text = String.Format(System.Globalization.CultureInfo.InvariantCulture, "ループ継ぎ目のなめらか接続: ON（{0:F1} 秒を重ねて自然なループに）", sec)
        End If
    End Sub

    Private Sub trkCrossfade_EditValueChanged(sender As Object, e As EventArgs) Handles trkCrossfade.EditValueChanged
        UpdateCrossfadeLabel()
    End Sub

    Private Sub btnBrowseOutput_Click(sender As Object, e As EventArgs) Handles btnBrowseOutput.Click
        Using dlg As New SaveFileDialog()
            dlg.Title = "最適化WebM動画の保存先を指定（同名の .webp ポスター画像も同時生成されます）"
            dlg.Filter = "WebM 動画ファイル (*.webm)|*.webm"
            dlg.DefaultExt = "webm"
            ' Quotes and spaces are stripped before parsing. If a malformed path throws, the
            ' exception is swallowed and both parts stay empty, so the fallbacks below are used.
            Dim currentNormalized = NormalizeOutputPath(Me.txtOutputPath.Text)
            Dim outDir As String = String.Empty
            Dim outName As String = String.Empty
            Try
                If Not String.IsNullOrWhiteSpace(currentNormalized) Then
                    outDir = System.IO.Path.GetDirectoryName(currentNormalized)
                    outName = System.IO.Path.GetFileName(currentNormalized)
                End If
            Catch ex As ArgumentException
            Catch ex As System.IO.PathTooLongException
            End Try
            ' The initial folder comes from the current path's folder, then the last output
            ' folder, then the last input folder, and each must exist on disk.
            If Not String.IsNullOrEmpty(outDir) AndAlso System.IO.Directory.Exists(outDir) Then
                dlg.InitialDirectory = outDir
            ElseIf Not String.IsNullOrWhiteSpace(_lastOutputDir) AndAlso System.IO.Directory.Exists(_lastOutputDir) Then
                dlg.InitialDirectory = _lastOutputDir
            ElseIf Not String.IsNullOrWhiteSpace(_lastInputDir) AndAlso System.IO.Directory.Exists(_lastInputDir) Then
                dlg.InitialDirectory = _lastInputDir
            End If
            ' For example, a source named intro.mp4 with an empty path box suggests
            ' intro_header.webm.
            If Not String.IsNullOrWhiteSpace(outName) Then
                dlg.FileName = outName
            ElseIf _source IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_source.FilePath) Then
                dlg.FileName = System.IO.Path.GetFileNameWithoutExtension(_source.FilePath) & "_header.webm"
            Else
                dlg.FileName = "header_video.webm"
            End If
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Me.txtOutputPath.Text = dlg.FileName
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Reset leaves the output path alone. With a known duration it sets the end to the full length
    ''' instead of 0.
    ''' </summary>
    Private Sub btnResetDefaults_Click(sender As Object, e As EventArgs) Handles btnResetDefaults.Click
        Me.cmbCodec.SelectedIndex = 0
        Me.chkRemoveAudio.Checked = True
        Me.spnTrimStart.Value = 0D
        If _source IsNot Nothing AndAlso _source.DurationSec > 0.0 Then
            Me.spnTrimEnd.Value = CDec(Math.Max(0.1, Math.Round(_source.DurationSec, 2)))
        Else
            Me.spnTrimEnd.Value = 0D
        End If
        Me.trkCrossfade.Value = 0
        UpdateCrossfadeLabel()
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' With a known duration, an end of 0 means the full length and a larger end is cut to it.
        ' For example, duration 10, start 9.7 and end 0 give a 0.3 s span, which is rejected.
        Dim trimStart = CDbl(Me.spnTrimStart.Value)
        Dim trimEnd = CDbl(Me.spnTrimEnd.Value)
        Dim crossfade = Math.Round(Me.trkCrossfade.Value * 0.1, 1)
        Dim output = NormalizeOutputPath(Me.txtOutputPath.Text)

        If _source IsNot Nothing AndAlso _source.DurationSec > 0.0 Then
            Dim effectiveEnd = If(trimEnd > 0.0, Math.Min(trimEnd, _source.DurationSec), _source.DurationSec)
            If (effectiveEnd - Math.Max(0.0, trimStart)) < 0.5 Then
                XtraMessageBox.Show(Me, "トリミング範囲（終了秒 − 開始秒）は 0.5 秒以上確保してください。", "入力内容の確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.spnTrimEnd.Focus()
                Return
            End If
        ElseIf trimEnd > 0.0 AndAlso (trimEnd - trimStart) < 0.5 Then
            XtraMessageBox.Show(Me, "トリミング終了秒は開始秒より 0.5 秒以上大きく指定してください（末尾まで出力する場合は 0.00 秒）。", "入力内容の確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.spnTrimEnd.Focus()
            Return
        End If

        ' Reached only after validation passes; the OK result and Close follow.
        _editedOptions.Codec = If(Me.cmbCodec.SelectedIndex = 1, VideoCodecType.Av1, VideoCodecType.Vp9)
        _editedOptions.RemoveAudio = Me.chkRemoveAudio.Checked
        _editedOptions.TrimStartSec = trimStart
        _editedOptions.TrimEndSec = trimEnd
        _editedOptions.LoopCrossfadeSec = crossfade
        _editedOptions.OutputWebmPath = output

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Trims whitespace, then any leading or trailing double quotes, then whitespace again, so '
    ''' "C:\out\a.webm" ' becomes C:\out\a.webm.
    ''' </summary>
    Private Shared Function NormalizeOutputPath(raw As String) As String
        If String.IsNullOrWhiteSpace(raw) Then Return String.Empty
        Return raw.Trim().Trim(""""c).Trim()
    End Function

    Private Shared Sub LockRowPanelHeight(rowPanel As Control, rowTable As TableLayoutPanel)
        ' Measures the table at the panel's current width, at least 1 pixel, with height left
        ' open.
        Dim h = rowTable.GetPreferredSize(New Size(Math.Max(1, rowPanel.ClientSize.Width), 0)).Height
        If h > 0 Then
            ' A width of 0 leaves the width unconstrained, so only the height is pinned; a
            ' measured height of 0 leaves both sizes unchanged.
            rowPanel.MinimumSize = New Size(0, h)
            rowPanel.MaximumSize = New Size(0, h)
        End If
    End Sub

End Class
