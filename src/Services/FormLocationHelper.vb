' Saves and restores the main form's bounds through UserAppSettings and places child forms next to
' their owner, all through shared methods with no state kept between calls. SaveMainFormLocation
' stores position in device pixels but size in 96-dpi logical pixels. ApplyMainFormLocation scales
' that size back by the current DPI and passes the rectangle through FormLocationAdjustment, which
' picks the monitor showing most of the top band. Both conversions rely on GetDpiScale.
' ApplyChildFormLocation offsets a child from the owner's normal bounds and clamps it to the
' owner's monitor.
Imports WebHeaderVideoOptimizer.Models

Namespace Services
    ''' <summary>
    ''' フォーム位置・サイズの復元・保存と、子フォームの初期配置（親からずらした重ね表示）を行います。起動時のメインフォーム位置復元および各子画面の初期配置は本クラスに集約します。
    ''' </summary>
    ''' <remarks>
    ''' 
    ''' ・メインフォームの位置復元はユーザー設定の値のみを参照します。保存されていない場合は、フォームが属するモニター（取得できなければプライマリスクリーン）の作業域中央に配置します。
    ''' ・子フォームは親フォームの左上を起点に、右下へ ChildOffsetLogicalPx（96dpi 基準）ずらして重ねて配置し、親が属するモニターの作業域内に収めます。
    ''' ・復元位置は FormLocationAdjustment で、タイトルバー相当の上端帯（48 px）が十分に見えているモニターの作業域内に収めます。
    '''   該当するモニターがない場合は、プライマリスクリーンの作業域中央に配置します。
    ''' 
    ''' </remarks>
    Public NotInheritable Class FormLocationHelper
        ''' <summary>
        ''' 子フォームを親フォームからずらす量（96dpi 基準の論理ピクセル）
        ''' </summary>
        ''' <remarks>
        '''
        ''' 以下で使用する
        ''' ・親フォームの左上を起点とした子フォームの座標オフセット
        ''' ・復元位置を判定する際に必要な、モニターと重なる上端帯の最小幅
        ''' 
        ''' </remarks>
        Public Const ChildOffsetLogicalPx As Integer = 80

        ''' <summary>
        ''' Private so the class cannot be instantiated; every member is Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' ユーザー設定へメインフォームの位置・サイズを反映する（保存・終了時に呼び出す）
        ''' </summary>
        Public Shared Sub SaveMainFormLocation(mainForm As Form, settings As UserAppSettings)
            If mainForm Is Nothing OrElse settings Is Nothing Then
                Return
            End If

            Dim isMax As Boolean = (mainForm.WindowState = FormWindowState.Maximized)
            ' A maximized or minimized form reports its normal-state rectangle through
            ' RestoreBounds, so the saved bounds are always the un-maximized ones.
            Dim bounds As Rectangle = If(mainForm.WindowState = FormWindowState.Normal,
                                         mainForm.Bounds,
                                         mainForm.RestoreBounds)
            ' 最小化・極端に小さいサイズは保存しない（次回起動では通常の既定サイズを採用する）
            If bounds.Width < 400 OrElse bounds.Height < 300 Then
                Return
            End If

            Dim dpiScale As Double = GetDpiScale(mainForm)
            ' Size is divided by the DPI scale, e.g. 1920x1080 at 144 dpi (scale 1.5) is stored as
            ' 1280x720, while Left and Top stay in device pixels.
            Dim logicalW As Integer = CInt(bounds.Width / dpiScale)
            Dim logicalH As Integer = CInt(bounds.Height / dpiScale)
            settings.HasSavedWindowBounds = True
            settings.WindowLeft = bounds.Left
            settings.WindowTop = bounds.Top
            ' Dividing can push a size under the floor, e.g. 500 px at scale 1.5 gives 333, stored
            ' as 400.
            settings.WindowWidth = Math.Max(400, logicalW)
            settings.WindowHeight = Math.Max(300, logicalH)
            settings.IsMaximized = isMax
        End Sub

        ''' <summary>
        ''' メインフォームの位置・サイズを適用する（Form.Load など Handle 確定後に呼び出す）
        ''' </summary>
        Public Shared Sub ApplyMainFormLocation(mainForm As Form, settings As UserAppSettings, defaultLogicalSize As Size)
            If mainForm Is Nothing Then
                Return
            End If

            Dim dpiScale As Double = GetDpiScale(mainForm)
            Dim minSize As Size = mainForm.MinimumSize

            ' The 400x300 floors mirror the ones SaveMainFormLocation writes, so smaller stored
            ' values fall through to first-run placement.
            If settings IsNot Nothing AndAlso settings.HasSavedWindowBounds AndAlso
               settings.WindowWidth >= 400 AndAlso settings.WindowHeight >= 300 Then '保存済み位置を復元する
                ' Logical size is scaled to the current DPI; the 100000 cap keeps CInt from
                ' overflowing on a corrupt saved value, and MinimumSize sets the lower bound.
                Dim desiredWidth As Integer = Math.Max(minSize.Width, CInt(Math.Min(100000, Math.Round(settings.WindowWidth * dpiScale))))
                Dim desiredHeight As Integer = Math.Max(minSize.Height, CInt(Math.Min(100000, Math.Round(settings.WindowHeight * dpiScale))))
                Dim restoredBounds As Rectangle = FormLocationAdjustment(
                    New Rectangle(settings.WindowLeft, settings.WindowTop, desiredWidth, desiredHeight),
                    minSize)

                mainForm.StartPosition = FormStartPosition.Manual
                mainForm.Bounds = restoredBounds

                ' Maximizing only after Bounds is set leaves the restored rectangle as the form's
                ' normal bounds for un-maximizing.
                If settings.IsMaximized Then
                    mainForm.WindowState = FormWindowState.Maximized
                End If
                Return
            End If

            ' 未保存は「初回起動」とし、フォームが属するモニターの作業域中央に配置する
            Dim currentScreen As Screen = Screen.FromControl(mainForm)
            If currentScreen Is Nothing Then
                currentScreen = Screen.PrimaryScreen
            End If
            Dim area As Rectangle = currentScreen.WorkingArea
            ' The default logical size is scaled like a restored one, then clipped to the working
            ' area before centering, e.g. 1280 wide in a 1920 area gives x = Left + 320.
            Dim w As Integer = Math.Max(minSize.Width, CInt(defaultLogicalSize.Width * dpiScale))
            Dim h As Integer = Math.Max(minSize.Height, CInt(defaultLogicalSize.Height * dpiScale))
            If w > area.Width Then w = area.Width
            If h > area.Height Then h = area.Height
            Dim x As Integer = area.Left + Math.Max(0, (area.Width - w) \ 2)
            Dim y As Integer = area.Top + Math.Max(0, (area.Height - h) \ 2)

            mainForm.StartPosition = FormStartPosition.Manual
            mainForm.Bounds = New Rectangle(x, y, w, h)
        End Sub

        ''' <summary>
        ''' 自己領域がモニター外に出ないように調整する
        ''' </summary>
        Public Shared Function FormLocationAdjustment(desiredBounds As Rectangle, minimumSize As Size) As Rectangle
            ' Size is raised to the minimum first so the top band below is measured on the final
            ' width.
            Dim w As Integer = Math.Max(minimumSize.Width, desiredBounds.Width)
            Dim h As Integer = Math.Max(minimumSize.Height, desiredBounds.Height)
            Dim x As Integer = desiredBounds.Left
            Dim y As Integer = desiredBounds.Top

            ' タイトルバーの掴み作業領域を高さ 48 の上端帯として扱う
            Const titleDragProtectLogicalH As Integer = 48
            ' Only this band is tested against monitors, so a window mostly off-screen still
            ' counts if its top strip is reachable; 48 and 80 are compared directly with pixel
            ' rectangles.
            Dim titleBandRect As New Rectangle(x, y, w, Math.Min(h, titleDragProtectLogicalH))

            Dim bestScreen As Screen = Nothing
            Dim bestArea As Long = 0
            For Each scr As Screen In Screen.AllScreens
                Dim hit As Rectangle = Rectangle.Intersect(scr.WorkingArea, titleBandRect)
                ' A monitor qualifies when the overlap is at least 80 wide and 16 high, e.g. a
                ' 1100-wide window at x = -1000 overlaps a monitor at 0 by 100 and qualifies,
                ' while at x = -1050 the 50 overlap does not.
                If hit.Width >= ChildOffsetLogicalPx AndAlso hit.Height >= 16 Then
                    ' Multiplying as Long keeps large overlaps from overflowing; the largest
                    ' overlap wins, and ties keep the earlier monitor.
                    Dim areaPx As Long = CLng(hit.Width) * CLng(hit.Height)
                    If areaPx > bestArea Then
                        bestArea = areaPx
                        bestScreen = scr
                    End If
                End If
            Next

            If bestScreen IsNot Nothing Then
                Dim wa As Rectangle = bestScreen.WorkingArea
                If w > wa.Width Then w = wa.Width
                If h > wa.Height Then h = wa.Height

                ' Right and bottom are clamped before left and top, so the top-left corner stays
                ' inside even at the limit; width and height are already clipped to the area.
                If x + w > wa.Right Then x = wa.Right - w
                If y + h > wa.Bottom Then y = wa.Bottom - h
                If x < wa.Left Then x = wa.Left
                If y < wa.Top Then y = wa.Top

                Return New Rectangle(x, y, w, h)
            End If

            ' With no qualifying monitor the saved position is discarded and the window is
            ' centered on the primary working area.
            Dim primaryArea As Rectangle = Screen.PrimaryScreen.WorkingArea
            If w > primaryArea.Width Then w = primaryArea.Width
            If h > primaryArea.Height Then h = primaryArea.Height
            Dim centeredX As Integer = primaryArea.Left + Math.Max(0, (primaryArea.Width - w) \ 2)
            Dim centeredY As Integer = primaryArea.Top + Math.Max(0, (primaryArea.Height - h) \ 2)
            Return New Rectangle(centeredX, centeredY, w, h)
        End Function

        ''' <summary>
        ''' 子フォームの配置（Show より前に呼び出し 1 回代入する）
        ''' </summary>
        Public Shared Sub ApplyChildFormLocation(childForm As Form, ownerForm As Form)
            If childForm Is Nothing Then
                Return
            End If

            ' Manual start position makes the Location set below take effect when the form is
            ' shown.
            childForm.StartPosition = FormStartPosition.Manual

            ' Without a live owner the child is centered on the primary screen using its own
            ' current size.
            If ownerForm Is Nothing OrElse ownerForm.IsDisposed Then
                Dim workingArea As Rectangle = Screen.PrimaryScreen.WorkingArea
                Dim centeredX As Integer = workingArea.Left + Math.Max(0, (workingArea.Width - childForm.Width) \ 2)
                Dim centeredY As Integer = workingArea.Top + Math.Max(0, (workingArea.Height - childForm.Height) \ 2)
                childForm.Location = New Point(centeredX, centeredY)
                Return
            End If

            Dim dpiScale As Double = GetDpiScale(childForm)
            ' The offset follows the child's DPI, e.g. 80 at scale 1.5 becomes 120 px.
            Dim offsetPx As Integer = CInt(ChildOffsetLogicalPx * dpiScale)
            ' RestoreBounds is used when the owner is maximized or minimized, so the child is
            ' offset from the owner's normal position.
            Dim parentRect As Rectangle = If(ownerForm.WindowState = FormWindowState.Normal,
                                             ownerForm.Bounds,
                                             ownerForm.RestoreBounds)

            Dim childX As Integer = parentRect.Left + offsetPx
            Dim childY As Integer = parentRect.Top + offsetPx

            Dim currentScreen As Screen = Screen.FromControl(ownerForm)
            If currentScreen Is Nothing Then
                currentScreen = Screen.PrimaryScreen
            End If
            Dim area As Rectangle = currentScreen.WorkingArea
            ' Clamped to the owner's monitor, e.g. owner Left 1800 plus offset 80 gives 1880; a
            ' 400-wide child on an area ending at 1920 moves to 1520.
            If childX + childForm.Width > area.Right Then
                childX = area.Right - childForm.Width
            End If
            If childY + childForm.Height > area.Bottom Then
                childY = area.Bottom - childForm.Height
            End If
            ' Left and top are checked last so a child larger than the area keeps its top-left
            ' corner visible.
            If childX < area.Left Then
                childX = area.Left
            End If
            If childY < area.Top Then
                childY = area.Top
            End If

            childForm.Location = New Point(childX, childY)
        End Sub

        ''' <summary>
        ''' 当該フォームのディスプレイ DPI をもとに、論理座標（96 dpi 基準）から DPI スケールを求める
        ''' </summary>
        Private Shared Function GetDpiScale(targetForm As Form) As Double
            If targetForm Is Nothing OrElse targetForm.DeviceDpi <= 0 Then
                Return 1.0R
            End If
            ' A DPI under 96 is treated as scale 1.0, so sizes are never shrunk below their
            ' logical values.
            Return Math.Max(1.0R, targetForm.DeviceDpi / 96.0R)
        End Function

    End Class
End Namespace
