' Loads a video picked by drag-and-drop or the open dialog into the form and shows a preview
' frame. Both entry points do nothing during a conversion and hand the path to
' LoadVideoSourceAsync. That method probes the file through the ffmpeg service, clears the
' previous result, fills the summary, trim range and suggested output path, then extracts a frame
' at zero seconds. The settings dialog copies its options back into the form's fields and
' re-extracts the preview only when the trim start moved. Preview requests share
' _previewExtractCts, so a newer request cancels the one still pending.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports DevExpress.XtraEditors
Imports WebHeaderVideoOptimizer.Models
Imports WebHeaderVideoOptimizer.Services

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    ' ============================================================================
    '  ドラッグ＆ドロップ ＆ ファイル選択ダイアログ
    ' ============================================================================
#Region "ドラッグ＆ドロップ ＆ ファイル選択ダイアログ"

    Private Async Sub HandleDroppedFile(droppedFile As String)
        ' The disposal check keeps a late drop from touching a form that is already gone.
        If _isConverting OrElse IsDisposed Then Return

        ' A null or empty path gets the unsupported-format warning, and nothing is loaded.
        If String.IsNullOrEmpty(droppedFile) Then
            XtraMessageBox.Show(Me, "対応している動画ファイル（.mp4 / .mov / .webm / .m4v / .mkv）をドロップしてください。", "未対応のファイル形式", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Await LoadVideoSourceAsync(droppedFile)
    End Sub

    ' ----------------------------------------------------------------------------
    '  動画ファイル選択ダイアログ
    ' ----------------------------------------------------------------------------
    Private Async Function OpenVideoDialogAsync() As Task
        If _isConverting Then Return

        Using openDialog As New OpenFileDialog()
            openDialog.Title = "ヘッダー最適化する動画ファイルを選択"
            openDialog.Filter = "動画ファイル (*.mp4;*.mov;*.webm;*.m4v;*.mkv)|*.mp4;*.mov;*.webm;*.m4v;*.mkv|すべてのファイル (*.*)|*.*"
            openDialog.CheckFileExists = True

            ' The remembered input folder is used only while it still exists; otherwise the dialog
            ' opens at its default location.
            If Not String.IsNullOrWhiteSpace(_userSettings.LastInputDirectory) AndAlso
                    Directory.Exists(_userSettings.LastInputDirectory) Then
                openDialog.InitialDirectory = _userSettings.LastInputDirectory
            End If

            If openDialog.ShowDialog(Me) <> DialogResult.OK Then Return

            Await LoadVideoSourceAsync(openDialog.FileName)
        End Using
    End Function
#End Region

    ' ============================================================================
    '  動画読み込み / プレビュー
    ' ============================================================================
#Region "動画読み込み / プレビュー"

    Private Async Function LoadVideoSourceAsync(filePath As String) As Task
        ' If the engine is not ready, the method returns before any UI state changes.
        If Not EnsureEngineReadyOrPrompt() Then Return
        ' This token belongs to the form-closing source. It is checked after each await so nothing
        ' updates a closing form.
        Dim ct = _formClosingCts.Token

        Try
            SetStatusProgress(0)
            SetStatusBarMessage("動画の情報を読み込んでいます: " & Path.GetFileName(filePath))
            AppendLog("動画ファイルを読み込んでいます: " & filePath)

            ' The linked source is cancelled either by form closing or by the 20-second timeout.
            ' The Catch tells them apart by checking ct first, so a bare
            ' OperationCanceledException there means the timeout fired.
            Using probeCts = CancellationTokenSource.CreateLinkedTokenSource(ct)
                probeCts.CancelAfter(TimeSpan.FromSeconds(20))
                ' If probing throws, the assignment does not happen and the previous
                ' _currentSource is kept.
                _currentSource = Await _ffmpegService.ProbeVideoAsync(filePath, probeCts.Token)
            End Using
            If ct.IsCancellationRequested Then Return

            ' The old result and HTML describe the previous video, so they are cleared before the
            ' new one is shown.
            _lastResult = Nothing
            memoHtmlCode.Text = String.Empty
            ResetResultComparisonStyle()

            RememberInputDirectory(_currentSource.FilePath)

            ' The flag stays raised while fields are filled from code. Finally lowers it even if
            ' formatting throws.
            _suppressOptionEvents = True
            Try
                txtInputPath.Text = _currentSource.FileName
                txtInputPath.ToolTip = _currentSource.FilePath
                ' Placeholder {4} is the newline, so the summary spans three lines.
                lblSourceSummary.Text = String.Format(
                    CultureInfo.InvariantCulture,
                    "解像度： {0}{4}再生時間： {1}{4}FPS： {2}  ／  元容量： {3}",
                    _currentSource.ResolutionDisplay,
                    _currentSource.DurationDisplay,
                    _currentSource.FrameRateDisplay,
                    _currentSource.FileSizeDisplay,
                    Environment.NewLine)
                _trimStartSec = 0
                ' The trim end is the duration rounded to two decimals, with a floor of 0.1. For
                ' example, 8.456 s becomes 8.46 and a zero duration becomes 0.1.
                _trimEndSec = Math.Max(0.1, Math.Round(_currentSource.DurationSec, 2))

                Dim suggestedDir As String
                If String.IsNullOrWhiteSpace(_userSettings.LastOutputDirectory) OrElse
                        Not Directory.Exists(_userSettings.LastOutputDirectory) Then
                    ' GetDirectoryName returns Nothing for a root path, so an empty directory is
                    ' used and the output name stays relative.
                    suggestedDir = If(Path.GetDirectoryName(_currentSource.FilePath), String.Empty)
                Else
                    suggestedDir = _userSettings.LastOutputDirectory
                End If
                Dim nameNoExt = Path.GetFileNameWithoutExtension(_currentSource.FilePath)
                ' For example, D:\clips\intro.mov with no saved output folder gives
                ' D:\clips\intro_header.webm.
                _outputWebmPath = Path.Combine(suggestedDir, nameNoExt & "_header.webm")
            Finally
                _suppressOptionEvents = False
            End Try

            ' Calculations run only after suppression is lifted, so they see the complete set of
            ' new values.
            UpdateUiCalculations()

            SetStatusBarMessage("プレビュー画像を作成しています...")
            ' The preview starts at zero seconds, matching the trim start that was just reset.
            Await RefreshPreviewFrameAsync(0, ct)
            If ct.IsCancellationRequested Then Return

            SetStatusBarMessage(String.Format(CultureInfo.InvariantCulture,
                "準備完了：{0}（{1} / {2}）—「目標容量で書き出し」を押してください。",
                _currentSource.FileName,
                _currentSource.ResolutionDisplay,
                _currentSource.FileSizeDisplay))
            AppendLog(String.Format(CultureInfo.InvariantCulture,
                "読み込み完了: {0} ({1}, {2}, {3})",
                _currentSource.FileName,
                _currentSource.ResolutionDisplay,
                _currentSource.DurationDisplay,
                _currentSource.FileSizeDisplay))
            SyncActionEnabledStates()
        Catch ex As Exception
            ' When the form is closing, the error is swallowed and no dialog is shown.
            If ct.IsCancellationRequested Then Return
            Dim errMsg As String = If(TypeOf ex Is OperationCanceledException,
                "動画の読み込みが20秒以内に終わらなかったため中止しました。" & Environment.NewLine &
                "ネットワーク上や外付けドライブの動画は、パソコン内（デスクトップ等）にコピーしてから読み込んでください。",
                WebHeaderVideoOptimizer.Services.UserFriendlyErrorHelper.FormatExceptionMessage(ex, "動画ファイルの読み込み"))
            AppendLog("動画読み込みエラー: " & ex.Message)
            SetStatusBarMessage("動画の読み込みに失敗しました。")
            SyncActionEnabledStates()

            XtraMessageBox.Show(Me, errMsg, "動画読み込みエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ' ----------------------------------------------------------------------------
    '  変換オプション詳細設定ダイアログ
    ' ----------------------------------------------------------------------------
    Private Async Function OpenDetailedSettingsDialogAsync() As Task
        If _isConverting Then Return

        ' The old trim start is kept so a preview refresh happens only if it changed.
        Dim previousTrimStart = _trimStartSec
        Using dialog As New SettingsDialog(BuildCurrentOptions(), _currentSource, _userSettings.LastInputDirectory, _userSettings.LastOutputDirectory)
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim result = dialog.ResultOptions
            _selectedCodec = result.Codec
            _removeAudio = result.RemoveAudio
            _trimStartSec = result.TrimStartSec
            _trimEndSec = result.TrimEndSec
            _loopCrossfadeSec = result.LoopCrossfadeSec
            _outputWebmPath = result.OutputWebmPath
            ' A blank output path is not remembered as a directory.
            If Not String.IsNullOrWhiteSpace(_outputWebmPath) Then
                RememberOutputDirectory(_outputWebmPath)
            End If
            UpdateUiCalculations()
            SyncActionEnabledStates()
            SetStatusBarMessage("詳細設定を更新しました。")

            ' Changes under 0.01 s are ignored; for example, 1.000 to 1.005 does not refresh.
            If _currentSource IsNot Nothing AndAlso Math.Abs(previousTrimStart - _trimStartSec) >= 0.01 Then
                Await RefreshPreviewFrameDebouncedAsync(_trimStartSec)
            End If
        End Using
    End Function

    Private Async Function RefreshPreviewFrameDebouncedAsync(timeSec As Double) As Task
        ' Cancelling the previous source makes that call's pending Task.Delay throw. Its own Catch
        ' absorbs the exception, so only the newest request survives.
        If _previewExtractCts IsNot Nothing Then
            _previewExtractCts.Cancel()
            _previewExtractCts.Dispose()
        End If
        Dim cts As New CancellationTokenSource()
        _previewExtractCts = cts

        Try
            ' Extraction starts only after the debounce delay passes with no newer request.
            Await Task.Delay(PreviewRefreshDebounceMs, cts.Token)
            Await RefreshPreviewFrameAsync(timeSec, cts.Token)
        Catch ex As OperationCanceledException
            ' 新しい要求で取り消された場合は何もしない
        End Try
    End Function

    Private Async Function RefreshPreviewFrameAsync(timeSec As Double, Optional externalCt As CancellationToken = Nothing) As Task
        ' With no source or no ffmpeg, the preview is left unchanged.
        If _currentSource IsNot Nothing AndAlso FfmpegLocator.IsFfmpegAvailable() Then
            Try
                Dim frame As Bitmap = Await _ffmpegService.ExtractPreviewFrameAsync(_currentSource.FilePath, timeSec, externalCt)
                If frame IsNot Nothing Then
                    ' The new image is assigned before the old one is disposed, so the picture box
                    ' never holds a disposed bitmap.
                    Dim oldImage As Image = picPreview.Image
                    picPreview.Image = frame
                    If oldImage IsNot Nothing Then
                        oldImage.Dispose()
                    End If
                    picPreview.Invalidate()
                End If
            Catch ex As OperationCanceledException
                ' キャンセル時は何もしない
            Catch
                ' プレビュー作成の失敗は無視する
            End Try
        End If
    End Function

#End Region

End Class
