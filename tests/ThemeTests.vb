''' <summary>
''' Exercises the Theme frame on a live Kcodeget under X. Each test gets a freshly shown form,
''' drives the frame's picture-box buttons by invoking their protected mouse handlers, and pumps
''' messages so the theme's timer can react. Results are read from control properties or, for the
''' window shape and the iconify request, straight from the X server through Xlib and the Shape
''' extension.
''' </summary>
Public Class ThemeTests
    Implements IDisposable

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (ByVal display As IntPtr) As IntPtr
    Private Declare Function XSelectInput Lib "libX11.so.6" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal mask As Long) As Integer
    Private Declare Function XSync Lib "libX11.so.6" (ByVal display As IntPtr, ByVal discard As Integer) As Integer
    Private Declare Function XCheckTypedEvent Lib "libX11.so.6" (ByVal display As IntPtr, ByVal type As Integer, ByVal xevent As IntPtr) As Integer
    Private Declare Function XInternAtom Lib "libX11.so.6" (ByVal display As IntPtr, ByVal name As String, ByVal onlyIfExists As Integer) As IntPtr
    Private Declare Function XShapeGetRectangles Lib "libXext.so.6" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal kind As Integer, ByRef count As Integer, ByRef ordering As Integer) As IntPtr

    ''' <summary>
    ''' Opened once on the default display and shared, so every test instance uses the same
    ''' connection.
    ''' </summary>
    Private Shared ReadOnly Display As IntPtr = XOpenDisplay(IntPtr.Zero)
    Private ReadOnly form As New Kcodeget
    Private ReadOnly theme As Theme = form.Theme1

    ''' <summary>
    ''' xUnit makes a new instance per test, so each test gets its own shown form; the 100 ms pump
    ''' lets the window be created and painted first.
    ''' </summary>
    Public Sub New()
        form.Show()
        Pump(100)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    ''' <summary>
    ''' Runs queued window messages and timer ticks for the given time, sleeping 10 ms between
    ''' passes.
    ''' </summary>
    Private Shared Sub Pump(ByVal milliseconds As Integer)
        Dim until As Date = Date.Now.AddMilliseconds(milliseconds)
        Do While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' Raises a picture box's mouse event as the X driver does for a press, release, enter or leave.
    Private Shared Sub Raise(ByVal box As PictureBox, ByVal method As String)
        ' OnMouseDown and OnMouseUp need MouseEventArgs (left button, one click, at 5,5), while
        ' OnMouseEnter and OnMouseLeave take plain EventArgs; Invoke fails on a mismatched
        ' argument type.
        Dim args As EventArgs = If(method.StartsWith("OnMouse") AndAlso (method.EndsWith("Down") OrElse method.EndsWith("Up")),
            New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0), EventArgs.Empty)
        ' The On methods are protected on Control, so they are found with the NonPublic instance
        ' flags and invoked on the box.
        GetType(Control).GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(box, {args})
    End Sub

    <Fact>
    Public Sub PaintLaysTheFrameOutFromTheClientSize()
        form.ClientSize = New Size(400, 300)
        theme.Refresh()
        ' Expected values follow from the 400×300 client size alone: 300 − 19 − 29 = 252 high, 400
        ' − 12 − 6 = 382 wide, 400 − 12 − 106 = 282 wide, and the close box at x 368.
        Assert.Equal(300 - 19 - 29, theme.ImageBox3.Height)
        Assert.Equal(400 - 12 - 6, theme.ImageBox5.Width)
        Assert.Equal(400 - 12 - 106, theme.HeaderControl.Width)
        Assert.Equal(400 - 32, theme.PictureBox0.Left)
        Assert.Equal("漢字コード取得", theme.HeaderControl.HeadLabel.Text)
    End Sub

    <Fact>
    Public Sub SethWndRgnShapesTheFormRowByRowAndStartsTheTimer()
        theme.Timeout()
        form.ClientSize = New Size(364, 236)
        theme.SethWndRgn(form)
        Dim count, ordering As Integer
        ' Kind 0 asks for the bounding shape; count and ordering come back by reference.
        Dim rects As IntPtr = XShapeGetRectangles(Display, form.Handle, 0, count, ordering)
        ' Each XRectangle is x, y, width, height: four 16-bit fields.
        Dim rectangle = Function(index As Integer) Enumerable.Range(0, 4).Select(Function(field) Runtime.InteropServices.Marshal.ReadInt16(rects, index * 8 + field * 2)).ToArray()
        ' Each rectangle is one pixel high: the first covers x 288 to 358 of row 0, and the last
        ' covers x 11 to 359 of row 235, the bottom row of the 236-high client area.
        Assert.Equal(New Short() {288, 0, 71, 1}, rectangle(0))
        Assert.Equal(New Short() {11, 235, 349, 1}, rectangle(count - 1))
        Assert.True(theme.TimerTheme.Enabled)
    End Sub

    <Fact>
    Public Sub CloseButtonShowsItsPressedPictureAndClosesTheForm()
        Raise(theme.PictureBox0, "OnMouseDown")
        Assert.Same(theme.PictureBox42.Image, theme.PictureBox0.Image)
        Raise(theme.PictureBox0, "OnMouseUp")
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub MaximizeFillsTheScreenAndRestoreReturnsTheSavedBounds()
        Dim saved As Rectangle = form.Bounds
        Raise(theme.PictureBox1, "OnMouseDown")
        Assert.Same(theme.PictureBox52.Image, theme.PictureBox1.Image)
        Raise(theme.PictureBox1, "OnMouseUp")
        ' Maximize covers the whole primary screen and swaps the maximize box for the restore box;
        ' restore puts back the bounds saved before.
        Assert.Equal(Screen.PrimaryScreen.Bounds, form.Bounds)
        Assert.False(theme.PictureBox1.Visible)
        Assert.True(theme.PictureBox2.Visible)

        Raise(theme.PictureBox2, "OnMouseDown")
        Assert.Same(theme.PictureBox62.Image, theme.PictureBox2.Image)
        Raise(theme.PictureBox2, "OnMouseUp")
        Assert.Equal(saved, form.Bounds)
        Assert.True(theme.PictureBox1.Visible)
        Assert.False(theme.PictureBox2.Visible)
    End Sub

    ' Xvfb runs no window manager, so the test reads the iconify request (ICCCM WM_CHANGE_STATE,
    ' IconicState 3) that the form sends to the root window.
    <Fact>
    Public Sub MinimizeButtonAsksToIconifyTheForm()
        ' 1 << 19 is SubstructureNotifyMask, under which client messages sent to the root window
        ' reach this connection; XSync makes the selection take effect before the press.
        XSelectInput(Display, XDefaultRootWindow(Display), 1L << 19)
        XSync(Display, 0)
        Raise(theme.PictureBox3, "OnMouseDown")
        Raise(theme.PictureBox3, "OnMouseUp")
        ' The pump lets the form send its request, and the second XSync waits until the server has
        ' delivered pending events to this connection.
        Pump(100)
        XSync(Display, 0)
        ' 192 bytes holds one XEvent on a 64-bit Xlib; type 33 is ClientMessage, and
        ' XCheckTypedEvent returns nonzero when one was queued.
        Dim xevent As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(192)
        Assert.NotEqual(0, XCheckTypedEvent(Display, 33, xevent))
        ' Offsets 40 and 56 are the message_type field and the first long of the data in a 64-bit
        ' XClientMessageEvent.
        Assert.Equal(XInternAtom(Display, "WM_CHANGE_STATE", 0), Runtime.InteropServices.Marshal.ReadIntPtr(xevent, 40))
        Assert.Equal(3, Runtime.InteropServices.Marshal.ReadInt64(xevent, 56))
    End Sub

    <Fact>
    Public Sub SwitchedOffButtonsShowTheirDisabledPicturesAndIgnorePresses()
        Dim changes As New List(Of String)
        AddHandler theme.MaxButtonChange, Sub() changes.Add("max")
        AddHandler theme.MinButtonChange, Sub() changes.Add("min")
        Dim saved As Rectangle = form.Bounds
        theme.MaxButton = False
        theme.MinButton = False
        ' Switching the buttons off raises MaxButtonChange and then MinButtonChange, in the order
        ' they are set.
        Assert.Equal({"max", "min"}, changes)
        For Each box As PictureBox In {theme.PictureBox1, theme.PictureBox3}
            Raise(box, "OnMouseDown")
            Raise(box, "OnMouseUp")
        Next
        ' Presses on switched-off boxes change neither their disabled pictures nor the form's
        ' bounds or window state.
        Assert.Same(theme.PictureBox54.Image, theme.PictureBox1.Image)
        Assert.Same(theme.PictureBox74.Image, theme.PictureBox3.Image)
        Assert.Equal(saved, form.Bounds)
        Assert.Equal(FormWindowState.Normal, form.WindowState)
    End Sub

    <Fact>
    Public Sub TheTimerShowsTheHoverPictureOfTheButtonUnderThePointer()
        Cursor.Position = theme.PictureBox0.PointToScreen(New Point(5, 5))
        ' 400 ms of pumped messages lets the theme's timer tick and compare the real pointer
        ' position with the boxes.
        Pump(400)
        Assert.Same(theme.PictureBox43.Image, theme.PictureBox0.Image)
        Assert.Same(theme.PictureBox51.Image, theme.PictureBox1.Image)

        theme.MinButton = False
        Cursor.Position = theme.PictureBox3.PointToScreen(New Point(5, 5))
        Pump(400)
        ' With the minimize box switched off, hovering it keeps its disabled picture, and the
        ' close box goes back to the picture held by PictureBox41.
        Assert.Same(theme.PictureBox41.Image, theme.PictureBox0.Image)
        Assert.Same(theme.PictureBox74.Image, theme.PictureBox3.Image)

        ' A released button hands the pictures back to the timer.
        theme.MinButton = True
        Raise(theme.PictureBox3, "OnMouseDown")
        Raise(theme.PictureBox3, "OnMouseUp")
        Cursor.Position = theme.PictureBox0.PointToScreen(New Point(5, 5))
        Pump(400)
        Assert.Same(theme.PictureBox43.Image, theme.PictureBox0.Image)
        Assert.Same(theme.PictureBox71.Image, theme.PictureBox3.Image)
    End Sub

    <Fact>
    Public Sub EnteringAButtonSetsItsTipAndLeavingClearsIt()
        Dim tips As New Dictionary(Of PictureBox, String) From {
            {theme.PictureBox0, "閉じる"}, {theme.PictureBox1, "最大化"}, {theme.PictureBox2, "元に戻す(縮小)"}, {theme.PictureBox3, "最小化"}}
        For Each tip In tips
            Raise(tip.Key, "OnMouseEnter")
            ' Entering sets the box's tip text on the theme's ToolTip, and leaving resets it to an
            ' empty string.
            Assert.Equal(tip.Value, theme.ToolTip.GetToolTip(tip.Key))
            Raise(tip.Key, "OnMouseLeave")
            Assert.Equal("", theme.ToolTip.GetToolTip(tip.Key))
        Next
    End Sub

    <Fact>
    Public Sub HeaderPaintShowsTheHiddenBackImage()
        theme.HeaderControl.BackgroundImage = Nothing
        theme.HeaderControl.Refresh()
        ' Painting the header puts BackImage's picture back as its background once it has been
        ' cleared.
        Assert.Same(theme.HeaderControl.BackImage.Image, theme.HeaderControl.BackgroundImage)
    End Sub

End Class
