' Places, saves and restores WinForms windows across monitors with different DPI, and sizes
' DevExpress buttons to fit their text. The settings object is the shared state:
' SanitizeLoadedSettings clamps it after loading, RestoreMainFormLocation reads it and
' SaveMainFormLocation writes it. Every save path sets SavedDpi to 96, so a later restore treats
' stored sizes as 96 dpi values and scales them only by the current monitor. GetDpiScale supplies
' the DeviceDpi/96 factor that the sizing methods multiply or divide by. FormLocationAdjustment is
' the final step that pulls a positioned form back inside a monitor's working area.
Namespace Services

    ''' <summary>
    ''' 窗体定位、DPI、多屏恢复和坐标兜底辅助。
    ''' 保存的坐标以 96 dpi 逻辑单位存储（与监视器 DPI 无关），
    ''' 恢复时按当前监视器 DeviceDpi/96 缩放，保证跨 DPI 显示一致。
    ''' </summary>
    Public NotInheritable Class FormLocationHelper

        ''' <summary>子窗体相对父窗体的偏移（逻辑像素 96dpi）。</summary>
        Public Const ChildOffsetLogicalPx As Integer = 80

        ''' <summary>有效的保存 DPI 下限（50% 缩放）。</summary>
        Private Const MinValidDpi As Integer = 48
        ''' <summary>有效的保存 DPI 上限（1000% 缩放）。</summary>
        Private Const MaxValidDpi As Integer = 960

        ''' <summary>保存到 settings.json 的坐标合理范围上限（逻辑像素 96dpi）。</summary>
        Private Const MaxSavedCoordinate As Integer = 100000

        ''' <summary>
        ''' The private constructor blocks instances, so the class is used only through its shared
        ''' members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' 返回窗体当前 DPI 缩放系数（DeviceDpi/96），最小 1。
        ''' </summary>
        Public Shared Function GetDpiScale(targetForm As Form) As Double
            ' A null form or a non-positive DeviceDpi falls back to a scale of 1.
            If targetForm Is Nothing OrElse CObj(targetForm).DeviceDpi <= 0 Then
                Return 1.0
            End If
            ' The factor never drops below 1, so monitors under 96 dpi are treated as 96. For
            ' example, 144 dpi gives 1.5, while 72 dpi gives 1, not 0.75.
            Return Math.Max(1.0, CObj(targetForm).DeviceDpi / 96.0)
        End Function

        ''' <summary>
        ''' 将以 savedDpi 保存的像素值归一化到 96 dpi 逻辑单位。
        ''' 定宽 Panel 等仅能以 96 基准定义的值必须在 Resize 前转换。
        ''' </summary>
        Public Shared Function NormalizeToLogical96(value As Integer, savedDpi As Integer) As Integer
            ' Zero or negative sizes become 0, which callers then reject through their Width > 0
            ' checks.
            If value <= 0 Then Return 0
            ' An implausible DPI is treated like 96, and the value is returned unscaled rather
            ' than divided by a bad number.
            If savedDpi < MinValidDpi OrElse savedDpi > MaxValidDpi OrElse savedDpi = 96 Then
                Return value
            End If

            ' For example, 1800 saved at 144 dpi gives 1800*96/144 = 1200. Below 96 dpi the result
            ' grows, so it is capped at Integer.MaxValue before CInt to avoid an overflow
            ' exception.
            Return CInt(Math.Min(Integer.MaxValue, Math.Round(value * 96.0 / savedDpi)))
        End Function

        ''' <summary>
        ''' 加载 settings.json 后立即校验并钳位坐标字段到合理范围。
        ''' 非法值（负数、SavedDpi=0、Left 超大偏移等）在写入下一版 settings.json 前被修复，
        ''' 防止保存时 DwmGetWindowAttribute 因极端尺寸抛出异常。
        ''' </summary>
        Public Shared Sub SanitizeLoadedSettings(settings As Models.UserSettings)
            If settings Is Nothing Then Return
            ' A DPI outside 48..960 (including 0 from a missing field) is reset to 96, so the
            ' stored sizes are taken as already logical.
            If settings.SavedDpi < MinValidDpi OrElse settings.SavedDpi > MaxValidDpi Then
                settings.SavedDpi = 96
            End If

            ' Position may be negative, because monitors can lie left of or above the primary one,
            ' but it is clamped to ±100000. For example, 250000 becomes 100000.
            settings.WindowLeft = Math.Max(-MaxSavedCoordinate, Math.Min(MaxSavedCoordinate, settings.WindowLeft))
            settings.WindowTop = Math.Max(-MaxSavedCoordinate, Math.Min(MaxSavedCoordinate, settings.WindowTop))
            ' Sizes and splitter positions are clamped to 0..100000; a negative width becomes 0,
            ' which restore then treats as "no saved bounds".
            settings.WindowWidth = Math.Max(0, Math.Min(MaxSavedCoordinate, settings.WindowWidth))
            settings.WindowHeight = Math.Max(0, Math.Min(MaxSavedCoordinate, settings.WindowHeight))
            settings.MainSplitterPosition = Math.Max(0, Math.Min(MaxSavedCoordinate, settings.MainSplitterPosition))
            settings.RightSplitterPosition = Math.Max(0, Math.Min(MaxSavedCoordinate, settings.RightSplitterPosition))
        End Sub

        ''' <summary>
        ''' 将主窗口的当前可用位置和大小写入设置对象，坐标以逻辑像素（96 dpi）存储。
        ''' 退出阶段常规窗口已隐藏，阻断优先级：
        ''' 1. 常规模式当前可见（正常运行中）
        ''' 2. lastNormalBounds 已捕获（Resize 期间记录的刚刚过渡中的常规几何，仅极边缘场景
        '''    会在处理 exit 之前发生过渡）
        ''' 3. previousSettings 沿用加载时的常规模式值
        ''' 4. 无可用值——置 HasWindowBounds=False，下次启动跳过常规窗口几何恢复，仅恢复最大化
        ''' </summary>
        Public Shared Sub SaveMainFormLocation(form As Form, settings As Models.UserSettings,
                                                previousSettings As Models.UserSettings,
                                                Optional lastNormalBounds As Rectangle = Nothing,
                                                Optional wasMaximizedBeforeMinimize As Boolean = False)
            If form Is Nothing OrElse settings Is Nothing Then Return

            ' Normal state with a real size: the width and height are divided by the current scale
            ' to store 96 dpi values, while Left and Top are copied unscaled. At a scale of 1.5, a
            ' 1500-pixel-wide window stores 1000, and never less than 100.
            If form.WindowState = FormWindowState.Normal AndAlso form.Width > 0 AndAlso form.Height > 0 Then
                Dim dpiScale As Double = GetDpiScale(form)
                settings.HasWindowBounds = True
                settings.WindowLeft = form.Left
                settings.WindowTop = form.Top
                settings.WindowWidth = Math.Max(100, CInt(Math.Round(form.Width / dpiScale)))
                settings.WindowHeight = Math.Max(100, CInt(Math.Round(form.Height / dpiScale)))
                settings.SavedDpi = 96
            ElseIf lastNormalBounds.Width > 0 AndAlso lastNormalBounds.Height > 0 Then
                Dim dpiScale As Double = GetDpiScale(form)
                settings.HasWindowBounds = True
                settings.WindowLeft = lastNormalBounds.Left
                settings.WindowTop = lastNormalBounds.Top
                settings.WindowWidth = Math.Max(100, CInt(Math.Round(lastNormalBounds.Width / dpiScale)))
                settings.WindowHeight = Math.Max(100, CInt(Math.Round(lastNormalBounds.Height / dpiScale)))
                settings.SavedDpi = 96
            ElseIf previousSettings IsNot Nothing AndAlso
                    previousSettings.HasWindowBounds AndAlso
                    previousSettings.WindowWidth > 0 AndAlso previousSettings.WindowHeight > 0 Then
                settings.HasWindowBounds = True
                settings.WindowLeft = previousSettings.WindowLeft
                settings.WindowTop = previousSettings.WindowTop
                ' The previous sizes may have been saved at another DPI, so they are normalized
                ' from their own SavedDpi before SavedDpi is overwritten with 96 below.
                settings.WindowWidth = NormalizeToLogical96(previousSettings.WindowWidth, previousSettings.SavedDpi)
                settings.WindowHeight = NormalizeToLogical96(previousSettings.WindowHeight, previousSettings.SavedDpi)
                settings.SavedDpi = 96
            Else
                ' Without usable bounds, the next restore skips the saved geometry and uses the
                ' default size centred on screen.
                settings.HasWindowBounds = False
                settings.SavedDpi = 96
            End If

            ' A minimized window counts as maximized only if it was maximized before minimizing,
            ' so restore can reopen it maximized.
            settings.IsMaximized = form.WindowState = FormWindowState.Maximized OrElse
                                   (form.WindowState = FormWindowState.Minimized AndAlso wasMaximizedBeforeMinimize)
        End Sub

        ''' <summary>
        ''' 根据设置或默认大小恢复主窗口位置，自动按 DPI 缩放。
        ''' </summary>
        Public Shared Sub RestoreMainFormLocation(form As Form, settings As Models.UserSettings, defaultLogicalWidth As Integer, defaultLogicalHeight As Integer)
            If form Is Nothing Then Return

            Dim dpiScale As Double = GetDpiScale(form)

            If settings IsNot Nothing AndAlso settings.HasWindowBounds AndAlso
               settings.WindowWidth > 0 AndAlso settings.WindowHeight > 0 Then
                ' Stored sizes are converted to 96 dpi values first, then scaled by the form's
                ' current DPI.
                Dim logicalW As Integer = NormalizeToLogical96(settings.WindowWidth, settings.SavedDpi)
                Dim logicalH As Integer = NormalizeToLogical96(settings.WindowHeight, settings.SavedDpi)

                ' The monitor is chosen from the saved top-left corner, so the size cap matches
                ' the monitor the window is about to appear on.
                Dim monitorWorkingArea = Screen.FromPoint(New Point(settings.WindowLeft, settings.WindowTop)).WorkingArea

                ' The cap is at least the form's minimum size, so Math.Min below can never push
                ' the size under MinimumSize.
                Dim capW As Integer = Math.Max(form.MinimumSize.Width, monitorWorkingArea.Width)
                Dim capH As Integer = Math.Max(form.MinimumSize.Height, monitorWorkingArea.Height)

                ' For example, logical 1000 at a scale of 1.5 gives 1500. A 1400-wide working area
                ' caps it at 1400, and a MinimumSize width of 800 leaves 1400.
                Dim width As Integer = CInt(Math.Max(form.MinimumSize.Width, Math.Min(capW, Math.Round(logicalW * dpiScale))))
                Dim height As Integer = CInt(Math.Max(form.MinimumSize.Height, Math.Min(capH, Math.Round(logicalH * dpiScale))))

                ' Manual start position makes WinForms keep the Bounds set here instead of
                ' choosing its own location.
                form.StartPosition = FormStartPosition.Manual
                form.Bounds = New Rectangle(settings.WindowLeft, settings.WindowTop, width, height)
                ' The saved corner may now lie off every monitor, for example after a display was
                ' removed, so the form is pulled back into a working area.
                FormLocationAdjustment(form)
                Return
            End If

            ' Default path: for example, 1200x800 at a scale of 1.25 gives 1500x1000, each at
            ' least the form's minimum size.
            Dim logicalDefaultW As Integer = Math.Max(form.MinimumSize.Width, CInt(Math.Round(defaultLogicalWidth * dpiScale)))
            Dim logicalDefaultH As Integer = Math.Max(form.MinimumSize.Height, CInt(Math.Round(defaultLogicalHeight * dpiScale)))

            Dim workingArea = Screen.FromControl(form).WorkingArea
            ' The default is then limited to the working area, but never below MinimumSize, even
            ' when the screen is smaller.
            Dim logicalWidth As Integer = Math.Min(logicalDefaultW, Math.Max(form.MinimumSize.Width, workingArea.Width))
            Dim logicalHeight As Integer = Math.Min(logicalDefaultH, Math.Max(form.MinimumSize.Height, workingArea.Height))

            form.StartPosition = FormStartPosition.Manual
            ' Centred in the working area. With a 1920x1040 area and a 1500x1000 form, left = 210
            ' and top = 20. Math.Max(0, …) keeps an oversize form at the top-left corner.
            form.Bounds = New Rectangle(
                workingArea.Left + Math.Max(0, (workingArea.Width - logicalWidth) \ 2),
                workingArea.Top + Math.Max(0, (workingArea.Height - logicalHeight) \ 2),
                logicalWidth,
                logicalHeight)
            FormLocationAdjustment(form)
        End Sub

        ''' <summary>
        ''' 收口窗体到最合理的显示器工作区内，优先使用重叠面积最大的监视器。
        ''' </summary>
        Public Shared Sub FormLocationAdjustment(targetForm As Form)
            If targetForm Is Nothing Then Return

            Dim bounds As Rectangle = targetForm.Bounds
            Dim bestScreen As Screen = Nothing
            Dim bestOverlapArea As Long = 0

            ' Each monitor's working area is intersected with the form, and the monitor with the
            ' largest overlap wins. Because the comparison is strict, the first monitor wins a
            ' tie.
            For Each candidateScreen As Screen In Screen.AllScreens
                Dim wa As Rectangle = candidateScreen.WorkingArea
                Dim intersection As Rectangle = Rectangle.Intersect(wa, bounds)
                If intersection.IsEmpty Then Continue For

                ' The area is computed as Long so that very large rectangles cannot overflow
                ' Integer.
                Dim overlapArea As Long = CLng(intersection.Width) * intersection.Height
                If overlapArea > bestOverlapArea Then
                    bestOverlapArea = overlapArea
                    bestScreen = candidateScreen
                End If
            Next

            ' No monitor overlaps the form at all: it is shrunk to fit the primary working area
            ' and centred there.
            If bestScreen Is Nothing Then
                Dim pwa As Rectangle = Screen.PrimaryScreen.WorkingArea
                Dim fallbackWidth As Integer = Math.Min(bounds.Width, pwa.Width)
                Dim fallbackHeight As Integer = Math.Min(bounds.Height, pwa.Height)
                Dim fallbackLeft As Integer = pwa.Left + Math.Max(0, (pwa.Width - fallbackWidth) \ 2)
                Dim fallbackTop As Integer = pwa.Top + Math.Max(0, (pwa.Height - fallbackHeight) \ 2)
                targetForm.Bounds = New Rectangle(fallbackLeft, fallbackTop, fallbackWidth, fallbackHeight)
                Return
            End If

            Dim workArea As Rectangle = bestScreen.WorkingArea
            ' The size is shrunk to the chosen working area first, so the position checks below
            ' can always succeed.
            Dim clampWidth As Integer = Math.Min(bounds.Width, workArea.Width)
            Dim clampHeight As Integer = Math.Min(bounds.Height, workArea.Height)
            Dim clampLeft As Integer = bounds.Left
            Dim clampTop As Integer = bounds.Top

            ' Right and bottom overflow is fixed by shifting back, then left and top are pinned.
            ' For example, with an area of 0..1920, left 1800 and width 400, left becomes 1520.
            If clampLeft + clampWidth > workArea.Right Then clampLeft = workArea.Right - clampWidth
            If clampLeft < workArea.Left Then clampLeft = workArea.Left
            If clampTop + clampHeight > workArea.Bottom Then clampTop = workArea.Bottom - clampHeight
            If clampTop < workArea.Top Then clampTop = workArea.Top

            Dim clampedBounds As New Rectangle(clampLeft, clampTop, clampWidth, clampHeight)
            ' Bounds is assigned only when something changed, so a form that already fits is not
            ' moved or resized again.
            If clampedBounds <> bounds Then
                targetForm.Bounds = clampedBounds
            End If
        End Sub

        ''' <summary>
        ''' 将子窗体定位到父窗体左上偏移位置；父窗体不可用时定位到主屏工作区中央。
        ''' </summary>
        Public Shared Sub ApplyChildFormLocation(childForm As Form, ownerForm As Form)
            If childForm Is Nothing Then Return

            childForm.StartPosition = FormStartPosition.Manual
            Dim dpiScale As Double = GetDpiScale(childForm)
            ' The offset uses the child's DPI: 80 at a scale of 1.5 gives 120 pixels.
            Dim offset As Integer = CInt(Math.Round(ChildOffsetLogicalPx * dpiScale))

            ' A disposed or minimized owner has no usable position, so the child falls back to the
            ' primary screen.
            If ownerForm IsNot Nothing AndAlso
               Not ownerForm.IsDisposed AndAlso
               ownerForm.WindowState <> FormWindowState.Minimized Then
                Dim workArea As Rectangle = Screen.FromControl(ownerForm).WorkingArea
                Dim left As Integer = ownerForm.Left + offset
                Dim top As Integer = ownerForm.Top + offset

                ' The child is kept inside the owner's monitor, but its size is not changed. If it
                ' is wider than the area, the later left check wins and it starts at the area's
                ' left edge.
                If left + childForm.Width > workArea.Right Then left = workArea.Right - childForm.Width
                If left < workArea.Left Then left = workArea.Left
                If top + childForm.Height > workArea.Bottom Then top = workArea.Bottom - childForm.Height
                If top < workArea.Top Then top = workArea.Top

                childForm.Location = New Point(left, top)
                Return
            End If

            ' Centred on the primary working area, then passed to FormLocationAdjustment, which
            ' may also shrink it to fit.
            Dim primaryWorkArea As Rectangle = Screen.PrimaryScreen.WorkingArea
            childForm.Location = New Point(
                primaryWorkArea.Left + Math.Max(0, (primaryWorkArea.Width - childForm.Width) \ 2),
                primaryWorkArea.Top + Math.Max(0, (primaryWorkArea.Height - childForm.Height) \ 2))
            FormLocationAdjustment(childForm)
        End Sub

        ''' <summary>
        ''' 保证按钮能完整容纳主文本和可选的缓存文本，不被截断。
        ''' </summary>
        Public Shared Sub EnsureButtonFitsText(btn As DevExpress.XtraEditors.SimpleButton, Optional alternateText As String = Nothing)
            If btn Is Nothing Then Return

            ' If the button is not yet on a form, GetDpiScale gets Nothing and uses a scale of 1.
            Dim dpiScale As Double = GetDpiScale(btn.FindForm())
            ' The DevExpress appearance font is used only when it is enabled, because that is the
            ' font the button draws with.
            Dim font As Font = If(btn.Appearance.Options.UseFont AndAlso btn.Appearance.Font IsNot Nothing,
                btn.Appearance.Font, btn.Font)

            Dim primaryTextSize = TextRenderer.MeasureText(If(btn.Text, String.Empty), font, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.SingleLine)
            Dim textWidth As Integer = primaryTextSize.Width
            Dim textHeight As Integer = primaryTextSize.Height
            ' The wider and taller of the two texts is used, so the button does not need to resize
            ' when its text switches to the alternate one.
            If Not String.IsNullOrEmpty(alternateText) Then
                Dim altSize = TextRenderer.MeasureText(alternateText, font, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.SingleLine)
                textWidth = Math.Max(textWidth, altSize.Width)
                textHeight = Math.Max(textHeight, altSize.Height)
            End If

            Dim contentWidth As Integer = 0
            ' An SVG icon width defaults to 16 and the gap is at least 6; both are logical and
            ' scaled here. A raster image's width is used as is, and only its 10-pixel margin is
            ' scaled.
            If btn.ImageOptions.SvgImage IsNot Nothing Then
                Dim iconWidth As Integer = If(btn.ImageOptions.SvgImageSize.Width > 0, btn.ImageOptions.SvgImageSize.Width, 16)
                Dim imageGap As Integer = Math.Max(6, btn.ImageOptions.ImageToTextIndent)
                contentWidth = CInt(Math.Ceiling((iconWidth + imageGap + 4) * dpiScale))
            ElseIf btn.ImageOptions.Image IsNot Nothing Then
                contentWidth = btn.ImageOptions.Image.Width + CInt(Math.Ceiling(10 * dpiScale))
            End If

            Dim horizontalPadding As Integer = CInt(Math.Ceiling(26 * dpiScale))
            Dim verticalPadding As Integer = CInt(Math.Ceiling(12 * dpiScale))

            ' For example, at a scale of 1.25 with text 60 wide, a 16-pixel SVG and indent 0:
            ' content = ceil(26*1.25) = 33 and padding = 33, giving 126. The result is never
            ' smaller than the current width.
            Dim minWidth As Integer = Math.Max(btn.Width, textWidth + contentWidth + horizontalPadding)
            Dim minHeight As Integer = Math.Max(btn.Height, Math.Max(CInt(Math.Ceiling(32 * dpiScale)), textHeight + verticalPadding))
            ' MinimumSize is set as well as Size, so later layout cannot shrink the button.
            ' Because of the Math.Max above, repeated calls only ever grow it.
            btn.MinimumSize = New Size(minWidth, minHeight)
            btn.Size = New Size(minWidth, minHeight)
        End Sub

    End Class

End Namespace
