Imports System.Reflection
Imports Spooky

' Each test shows the real frmMain under X (Xvfb) and raises the events a user's pointer would.
Public Class FormTests

    ''' <summary>
    ''' Looks up the protected On* method by name on Control and invokes it on the given control, so
    ''' the control's own handlers run as if the pointer had acted; a misspelt name makes GetMethod
    ''' return Nothing and Invoke throw.
    ''' </summary>
    Private Shared Sub Raise(control As Control, handler As String, e As EventArgs)
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {e})
    End Sub

    Private Shared Function Pointer(button As MouseButtons, x As Integer, y As Integer) As MouseEventArgs
        ' One click and zero wheel delta; the x and y are client coordinates of the control the
        ' event is raised on.
        Return New MouseEventArgs(button, 1, x, y, 0)
    End Function

    Private Shared Function Colour(picture As PictureBox) As Color
        ' Reads the image's top-left pixel, which lets a test tell which bitmap is shown; the
        ' image must be a Bitmap or the cast throws.
        Return DirectCast(picture.Image, Bitmap).GetPixel(0, 0)
    End Function

    ' Runs the form's message loop until the program exits; fails if it has not exited after seconds.
    Private Shared Function RunUntilExit(form As frmMain, onShown As Action, seconds As Integer) As Boolean
        ' Starts True and only the watchdog's Tick sets it False, so a normal close of the form
        ' leaves it True.
        Dim exited As Boolean = True
        Dim watchdog As New Timer With {.Interval = seconds * 1000}
        AddHandler watchdog.Tick, Sub()
                                      exited = False
                                      watchdog.Stop()
                                      form.Close()
                                  End Sub
        ' The watchdog starts only once the form is shown, so the limit counts from first display;
        ' onShown runs inside the message loop, so closes it triggers are processed.
        AddHandler form.Shown, Sub()
                                   watchdog.Start()
                                   onShown()
                               End Sub
        ' Blocks until the form closes, either from the code under test or from the watchdog's
        ' Close.
        Application.Run(form)
        watchdog.Dispose()
        Return exited
    End Function

    <Fact>
    Public Sub StartOpensFrmMainThroughMyApplicationWithItsResources()
        Dim shown As frmMain = Nothing
        Dim loaded As Boolean
        Dim onIdle As EventHandler = Sub()
                                         ' Idle fires repeatedly; this guard captures only the
                                         ' first open form and only once.
                                         If shown IsNot Nothing OrElse Application.OpenForms.Count = 0 Then Return
                                         shown = TryCast(Application.OpenForms(0), frmMain)
                                         loaded = shown.Icon IsNot Nothing AndAlso shown.picSkull.Image IsNot Nothing AndAlso
                                             shown.picX.Image IsNot Nothing AndAlso shown.picHellYes.Image IsNot Nothing
                                         ' Closing the startup form ends the application's Run, so
                                         ' the test continues past the call below.
                                         shown.Close()
                                     End Sub
        AddHandler Application.Idle, onIdle
        Try
            ' Goes through the project's application startup, so the form found must be the one
            ' that startup opens, with its resources loaded.
            Call New My.MyApplication().Run(New String() {})
        Finally
            ' Application.Idle is shared, so the handler is removed even if Run throws, keeping it
            ' from firing in later tests.
            RemoveHandler Application.Idle, onIdle
        End Try
        Assert.NotNull(shown)
        Assert.True(loaded)
        Assert.Equal(FormBorderStyle.None, shown.FormBorderStyle)
        Assert.Equal("It's Nearly October", shown.lblTitle.Text)
        Assert.Equal("Time to get spooky!", shown.Label1.Text)
        Assert.False(shown.picHellYes.Visible)
    End Sub

    <Fact>
    Public Sub DraggingTheBarOrTitleMovesTheWindowByThePointersTravel()
        Using form As New frmMain()
            form.Show()
            form.Location = New Point(100, 100)
            ' Down at (10,5) then move to (14,8) is a travel of (4,3), taking (100,100) to
            ' (104,103).
            Raise(form.lblTitle, "OnMouseDown", Pointer(MouseButtons.Left, 10, 5))
            Raise(form.lblTitle, "OnMouseMove", Pointer(MouseButtons.Left, 14, 8))
            Assert.Equal(New Point(104, 103), form.Location)
            Raise(form.lblTitle, "OnMouseUp", Pointer(MouseButtons.Left, 14, 8))
            ' On the bar, (50,10) to (40,30) is (-10,20), taking (104,103) to (94,123).
            Raise(form.picTopBar, "OnMouseDown", Pointer(MouseButtons.Left, 50, 10))
            Raise(form.picTopBar, "OnMouseMove", Pointer(MouseButtons.Left, 40, 30))
            Assert.Equal(New Point(94, 123), form.Location)
        End Using
    End Sub

    <Fact>
    Public Sub OnlyTheLeftButtonDragsAndItsReleaseEndsTheDrag()
        Using form As New frmMain()
            form.Show()
            form.Location = New Point(100, 100)
            ' A right-button press must not start a drag, so the location stays at (100,100).
            Raise(form.picTopBar, "OnMouseDown", Pointer(MouseButtons.Right, 10, 5))
            Raise(form.picTopBar, "OnMouseMove", Pointer(MouseButtons.Right, 30, 25))
            Assert.Equal(New Point(100, 100), form.Location)
            Raise(form.picTopBar, "OnMouseDown", Pointer(MouseButtons.Left, 10, 5))
            ' Releasing the right button must not end a left drag: the move from x 10 to 12 still
            ' shifts the window to (102,100).
            Raise(form.picTopBar, "OnMouseUp", Pointer(MouseButtons.Right, 10, 5))
            Raise(form.picTopBar, "OnMouseMove", Pointer(MouseButtons.Left, 12, 5))
            Assert.Equal(New Point(102, 100), form.Location)
            ' After the left release, a move must no longer shift the window.
            Raise(form.picTopBar, "OnMouseUp", Pointer(MouseButtons.Left, 12, 5))
            Raise(form.picTopBar, "OnMouseMove", Pointer(MouseButtons.None, 40, 40))
            Assert.Equal(New Point(102, 100), form.Location)
        End Using
    End Sub

    <Fact>
    Public Sub PressingXShowsX2ReleasingShowsX1AndAClickExits()
        Dim form As New frmMain()
        Dim pressed, released As Color
        Dim exited = RunUntilExit(form, Sub()
                                            Raise(form.picX, "OnMouseDown", Pointer(MouseButtons.Left, 3, 3))
                                            pressed = Colour(form.picX)
                                            Raise(form.picX, "OnMouseUp", Pointer(MouseButtons.Left, 3, 3))
                                            released = Colour(form.picX)
                                            ' The click must end the program before the
                                            ' five-second watchdog fires, which keeps exited True.
                                            Raise(form.picX, "OnClick", EventArgs.Empty)
                                        End Sub, 5)
        Assert.True(exited)
        Assert.Equal(My.Resources.Resource1.X2.GetPixel(0, 0), pressed)
        Assert.Equal(My.Resources.Resource1.X1.GetPixel(0, 0), released)
        ' Ensures X1 and X2 differ at that pixel, so the two equality checks really tell the
        ' images apart.
        Assert.NotEqual(pressed, released)
    End Sub

    <Fact>
    Public Sub YesPlaysItsSoundInTheBackground()
        Using form As New frmMain()
            form.Show()
            ' The click must return with the form still visible, rather than the form closing.
            form.btnYes.PerformClick()
            Assert.True(form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub HellYesFillsTheScreenWithThePictureAndExitsOnTheTwoSecondTick()
        Dim form As New frmMain()
        Dim location As Point, size As Size, pictureShown As Boolean
        Dim clock = Stopwatch.StartNew()
        Dim exited = RunUntilExit(form, Sub()
                                            form.btnHellYes.PerformClick()
                                            location = form.Location
                                            size = form.Size
                                            pictureShown = form.picHellYes.Visible
                                            ' Timing starts just after the click, so the elapsed
                                            ' time measures the wait before the program exits.
                                            clock.Restart()
                                        End Sub, 5)
        Assert.True(exited)
        Assert.Equal(Point.Empty, location)
        Assert.Equal(New Size(1280, 720), size)
        Assert.True(pictureShown)
        ' Leaves slack around the two-second tick while staying below the five-second watchdog.
        Assert.InRange(clock.ElapsedMilliseconds, 1900, 4000)
    End Sub
End Class
