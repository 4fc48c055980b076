' Runs one header-video conversion from the form and wires ribbon buttons to it and to other async
' actions. StartConvertAsync checks in order: the run state and source, the engine, a default
' output path, option validation, AV1 encoder support and overwrite consent. Only then does it
' await the ffmpeg service, passing a progress reporter and a per-run cancellation token. The
' result goes to the comparison label, the HTML memo, the status bar and the log. The form fields
' _isConverting, _currentSource, _outputWebmPath, _convertCts and _closeAfterConvertCancel are
' shared with the rest of the form, and the Finally block always restores the non-converting
' state.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports WebHeaderVideoOptimizer.Models
Imports WebHeaderVideoOptimizer.Services

Partial Public Class MainForm
    Inherits XtraForm

    ''' <summary>
    ''' Every early Return before SetConvertingState(True) leaves the UI untouched, so none of those
    ''' exits need cleanup.
    ''' </summary>
    Private Async Function StartConvertAsync() As Task
        If _isConverting OrElse _currentSource Is Nothing Then
            Return
        End If

        If Not EnsureEngineReadyOrPrompt() Then
            Return
        End If

        ' Builds a default when no output path is set. For example, source C:\clips\intro.mp4 with
        ' no existing remembered directory gives C:\clips\intro_header.webm. If GetDirectoryName
        ' returns Nothing, the empty string makes Path.Combine yield just the file name.
        If String.IsNullOrWhiteSpace(NormalizeOutputPath(_outputWebmPath)) Then
            Dim baseDirectory As String =
                If(String.IsNullOrWhiteSpace(_userSettings.LastOutputDirectory) OrElse Not Directory.Exists(_userSettings.LastOutputDirectory),
                   If(Path.GetDirectoryName(_currentSource.FilePath), String.Empty),
                   _userSettings.LastOutputDirectory)

            _outputWebmPath = Path.Combine(baseDirectory, Path.GetFileNameWithoutExtension(_currentSource.FilePath) & "_header.webm")
            UpdateUiCalculations()
        End If

        Dim options As ConvertOptions = BuildCurrentOptions()
        Dim validationMessage As String = BitrateCalculator.ValidateOptions(_currentSource, options)
        If Not String.IsNullOrEmpty(validationMessage) Then
            XtraMessageBox.Show(Me, validationMessage, "設定内容の確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' This is checked after general validation so that a missing AV1 encoder is reported with
        ' its own message and log entry.
        If options.Codec = VideoCodecType.Av1 AndAlso Not FfmpegLocator.IsEncoderAvailable(FfmpegLocator.Av1EncoderName) Then
            AppendLog("選択された映像方式（AV1）は現在の動画変換エンジンで未対応のため、変換を中止しました。")
            XtraMessageBox.Show(Me,
                                FfmpegLocator.BuildMissingAv1EncoderMessage(),
                                "AV1 方式は利用できません",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
            Return
        End If

        ' Stores the path the options actually resolved, so the field matches the file that will
        ' be written.
        _outputWebmPath = options.OutputWebmPath

        ' Both the video and the poster are collected so one dialog lists every file at risk;
        ' answering No ends the run before the output directory is remembered.
        Dim overwriteTargets As New List(Of String)
        If File.Exists(options.OutputWebmPath) Then
            overwriteTargets.Add(Path.GetFileName(options.OutputWebmPath))
        End If

        If File.Exists(options.OutputPosterWebpPath) Then
            overwriteTargets.Add(Path.GetFileName(options.OutputPosterWebpPath) & "（ポスター画像）")
        End If

        If overwriteTargets.Count > 0 Then
            Dim overwriteResult As DialogResult =
                XtraMessageBox.Show(Me,
                                    "出力先に同名のファイルが既に存在します。上書きしてよろしいですか？" & Environment.NewLine &
                                    "・" & String.Join(Environment.NewLine & "・", overwriteTargets),
                                    "上書き確認",
                                    MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Question)
            If overwriteResult <> DialogResult.Yes Then
                Return
            End If
        End If

        ' The directory is remembered only once the user has committed to writing there.
        RememberOutputDirectory(options.OutputWebmPath)

        ' From here on, the Finally block is responsible for undoing the converting state.
        SetConvertingState(True)
        SetStatusProgress(0)
        SetStatusBarMessage("目標容量に合わせて動画を変換しています...")

        ' A fresh token source is created for each run and set back to Nothing in Finally, so code
        ' elsewhere that cancels through it must allow for Nothing.
        _convertCts = New CancellationTokenSource()
        ' Progress(Of T) captures the current synchronization context when it is created, so
        ' OnConvertProgressReported runs on the UI thread.
        Dim progress As New Progress(Of ConvertProgressInfo)(AddressOf OnConvertProgressReported)

        Try
            Dim result As ConvertResult = Await _ffmpegService.ConvertHeaderVideoAsync(
                _currentSource,
                options,
                progress,
                _convertCts.Token)

            _lastResult = result
            SetStatusProgress(100)

            ' In DevExpress appearances, a colour only applies when its matching Use* option is
            ' True, so each colour is paired with its flag.
            If result.IsWithinTarget Then
                lblResultComparison.Appearance.ForeColor = UiPalette.SuccessText
                lblResultComparison.Appearance.Options.UseForeColor = True
                lblResultComparison.Appearance.BackColor = UiPalette.SuccessBackground
                lblResultComparison.Appearance.Options.UseBackColor = True
                lblResultComparison.Appearance.BorderColor = UiPalette.SuccessBorder
                lblResultComparison.Appearance.Options.UseBorderColor = True
            Else
                lblResultComparison.Appearance.ForeColor = UiPalette.WarningText
                lblResultComparison.Appearance.Options.UseForeColor = True
                lblResultComparison.Appearance.BackColor = UiPalette.WarningBackground
                lblResultComparison.Appearance.Options.UseBackColor = True
                lblResultComparison.Appearance.BorderColor = UiPalette.WarningBorder
                lblResultComparison.Appearance.Options.UseBorderColor = True
            End If

            lblResultComparison.BorderStyle = BorderStyles.Simple

            lblResultComparison.Text =
                String.Format(CultureInfo.InvariantCulture,
                              "変換完了：{0}  ｜  ポスターWebP: {1}",
                              result.ComparisonSummaryText,
                              VideoSourceInfo.FormatByteSize(result.OutputPosterBytes))
            memoHtmlCode.Text = result.HtmlCode
            SetStatusBarMessage("書き出し完了：" & result.ComparisonSummaryText)
            AppendLog("出力WebM : " & result.OutputWebmPath)
            AppendLog("出力WebP : " & result.OutputPosterWebpPath)
        Catch ex As OperationCanceledException
            SetStatusProgress(0)
            SetStatusBarMessage("動画の変換をキャンセルしました。")
            AppendLog("ユーザー操作により変換処理をキャンセルしました。")
        Catch ex As Exception
            SetStatusProgress(0)
            SetStatusBarMessage("変換中にエラーが発生しました（右上の「変換ログ」で詳細を確認できます）。")
            Dim userMessage As String = UserFriendlyErrorHelper.FormatExceptionMessage(ex, "動画の最適化書き出し")
            AppendLog("エラー: " & ex.Message)

            Dim openLogResult As DialogResult =
                XtraMessageBox.Show(Me,
                                    userMessage & Environment.NewLine & Environment.NewLine & "変換ログを開いて詳細を確認しますか？",
                                    "変換エラー",
                                    MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Error)

            If openLogResult = DialogResult.Yes Then
                OpenConversionLogDialog()
            End If
        Finally
            If _convertCts IsNot Nothing Then
                _convertCts.Dispose()
                _convertCts = Nothing
            End If
            SetConvertingState(False)

            ' A close requested during conversion is replayed through BeginInvoke, so it runs
            ' after this method has unwound and the converting state is cleared. The flag is reset
            ' first so the replay is not deferred again.
            If _closeAfterConvertCancel AndAlso Not Me.IsDisposed Then
                _closeAfterConvertCancel = False
                BeginInvoke(New MethodInvoker(AddressOf Close))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Async Sub is needed to await inside a ribbon event handler; StartConvertAsync catches its
    ''' own exceptions.
    ''' </summary>
    Private Async Sub bbiFileOpen_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiFileOpen.ItemClick
        Await OpenVideoDialogAsync()
    End Sub

    Private Async Sub bbiStartConvert_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiStartConvert.ItemClick
        Await StartConvertAsync()
    End Sub

    Private Async Sub bbiRefreshPreview_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiRefreshPreview.ItemClick
        If _currentSource Is Nothing OrElse _isConverting Then
            Return
        End If

        SetStatusBarMessage("プレビュー画像を再取得しています...")
        ' The preview fetch uses the form-closing token, and the success message is skipped if
        ' closing has begun.
        Await RefreshPreviewFrameAsync(_trimStartSec, _formClosingCts.Token)
        If Not _formClosingCts.IsCancellationRequested Then
            SetStatusBarMessage("プレビュー画像を更新しました。")
        End If
    End Sub

    ''' <summary>
    ''' A single handler serves both the ribbon and toolbar settings buttons.
    ''' </summary>
    Private Async Sub bbiOpenSettings_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiOpenSettings.ItemClick, bbiToolbarSettings.ItemClick
        Await OpenDetailedSettingsDialogAsync()
    End Sub
End Class
