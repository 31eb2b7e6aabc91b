''' <summary>
''' Stopping a projection, the engine's messages, and the ways the Projector closes.
''' </summary>
Public Class StopAndCloseTests
    Public Sub New()
        ' Each test starts from the idle room state.
        Room.idle()
    End Sub

    ''' <summary>
    ''' A full-screen projection, or one of this window, that the engine and the room have started.
    ''' </summary>
    Private Sub projecting(Optional ByVal window As IntPtr = Nothing)
        ' A window handle of Nothing is IntPtr.Zero, which asks for full screen; any other handle
        ' is sent as a decimal string. After the engine reports red5OPReady, the room confirms
        ' with projectionStarted, and the helper returns once ProjectionTools.projecting is set.
        Dim mark As Integer = Room.mark()
        If window = IntPtr.Zero Then Room.send("projectFullScreen") Else Room.send("projectApplication", window.ToInt32().ToString())
        Room.waitForCall("red5OPReady", mark)
        Room.send("projectionStarted")
        Room.waitFor(Function() ProjectionTools.projecting)
    End Sub

    Private Sub assertStopped()
        ' A stop counts as finished only when the flag is cleared, the engine window is gone, and
        ' both the contour form and its pen box are hidden.
        Room.waitFor(Function() Not ProjectionTools.projecting)
        Room.waitFor(Function() Room.engineWindow() = IntPtr.Zero, False)
        Assert.False(Room.onUi(Function() Tools.myProjectingContourForm.Visible Or Tools.myProjectingContourForm.penBox.Visible))
    End Sub

    Private Function notice() As String
        ' Trailing NUL characters and spaces are trimmed, and a hidden label counts as "", so ""
        ' means no notice is shown.
        Return Room.onUi(Function() If(Tools.form1.notificationLabel.Visible, Tools.form1.notificationLabel.Text.TrimEnd(ChrW(0), " "c), ""))
    End Function

    Private Function closed() As Boolean
        ' OrElse checks disposal first, so the Visible query on the UI thread is skipped for a
        ' form that is already disposed.
        Return Tools.form1.IsDisposed OrElse Not Room.onUi(Function() Tools.form1.Visible)
    End Function

    <Fact>
    Public Sub StopFromTheRoomTellsTheLocalUserOnlyWhenSomeoneElseStopped()
        projecting()
        ' A stop sent with 8 and Alice must produce a notice naming Alice, while the stop sent
        ' with 7 and Me below must leave no notice.
        Room.send("stopProjection", "8", "Alice")
        assertStopped()
        Assert.Equal("Showing: Alice has stopped your projection.", notice())
        projecting()
        Room.send("stopProjection", "7", "Me")
        assertStopped()
        Assert.Equal("", notice())
    End Sub

    <Fact>
    Public Sub StopButtonEndsTheProjection()
        projecting()
        Room.onUi(Sub() Tools.form1.stopProjectionButton.PerformClick())
        assertStopped()
        Assert.Equal("", notice())
        ' After the stop, the stop button must be hidden as well.
        Assert.False(Room.onUi(Function() Tools.form1.stopProjectionButton.Visible))
    End Sub

    <Fact>
    Public Sub TrayStopEndsTheProjection()
        projecting()
        Room.onUi(Sub() Tools.form1.mnuStop.PerformClick())
        assertStopped()
    End Sub

    <Fact>
    Public Sub AnotherPresenterProjectingStopsOursAndSaysSo()
        projecting()
        Room.send("anotherPresenterProjecting")
        assertStopped()
        Assert.Equal("Another presenter is projecting.", notice())
        Assert.False(ProjectionTools.anotherPresenterProjected)
    End Sub

    <Fact>
    Public Sub ConnectionToOPFailedReportsTheErrorAndStops()
        ' Room settings are seeded so that the failure is reported through sendError; the
        ' single-argument call afterwards resets them.
        Room.sendRoomSettings(True, True)
        projecting()
        Dim mark As Integer = Room.mark()
        Room.send("connectionToOPFailed")
        Assert.Contains("<string>projector_error</string><string>OP_CONNECTION_FAILED</string>", Room.waitForCall("sendError", mark))
        assertStopped()
        Room.sendRoomSettings(True)
    End Sub

    <Fact>
    Public Sub ProjectionInterruptedAndTheProjectedWindowsFocusShowInTheNotice()
        ' Two separate windows let the test project Slides and then move focus away from it. The
        ' notice follows focus: it shows the suspended text while Notes is in front, and returns
        ' to "Showing: Slides" once Slides is focused again.
        Dim slides As IntPtr = Room.openWindow("Slides", New Rectangle(300, 300, 400, 300))
        Dim notes As IntPtr = Room.openWindow("Notes", New Rectangle(800, 300, 200, 200))
        projecting(slides)
        Room.waitFor(Function() notice() = "Showing: Slides")
        Room.send("projectionInterrupted")
        Room.waitFor(Function() notice() = "Projection interrupted. reconnecting...")
        Tools.SetForegroundWindow(notes)
        Room.waitFor(Function() notice() = "Projection suspended - window not in focus")
        Tools.SetForegroundWindow(slides)
        Room.waitFor(Function() notice() = "Showing: Slides")
    End Sub

    <Fact>
    Public Sub PenDrawsOnTheProjectedAreaWithThePickedColourAndClearErases()
        ' projectRegion opens the region form, and clicking btnProject starts the engine the same
        ' way the projecting helper does.
        Room.send("projectRegion", "200", "150", "400", "300")
        Room.waitFor(Function() Tools.frmRegion IsNot Nothing AndAlso Tools.frmRegion.Visible)
        Dim mark As Integer = Room.mark()
        Room.onUi(Sub() Tools.frmRegion.btnProject.PerformClick())
        Room.waitForCall("red5OPReady", mark)
        Room.send("projectionStarted")
        Room.waitFor(Function() ProjectionTools.projecting AndAlso Tools.myProjectingContourForm.penBox.Visible)
        Room.onUi(Sub()
                      Tools.myProjectingContourForm.penButton.PerformClick()
                      Tools.myProjectingContourForm.colorPicker.BackColor = Color.Blue
                      Tools.myProjectingContourForm.thicknessPicker.Value = 6
                  End Sub)
        Dim area As Rectangle = Room.onUi(Function() Tools.myDrawingForm.Bounds)
        ' The drawing surface must cover exactly the selected region.
        Assert.Equal(Rectangle.FromLTRB(Tools.selectedRegion.left, Tools.selectedRegion.top, Tools.selectedRegion.right, Tools.selectedRegion.bottom), area)
        Dim y As Integer = area.Top + 100
        ' Drags a horizontal stroke 100 px below the area's top, from 50 to 150 px in from its
        ' left edge; the midpoint at left + 100 is then checked.
        Room.xdotool("mousemove " & area.Left + 50 & " " & y & " mousedown 1 mousemove " & area.Left + 100 & " " & y & " mousemove " & area.Left + 150 & " " & y & " mouseup 1")
        Room.waitFor(Function() screenColour(area.Left + 100, y) = Color.Blue.ToArgb())
        ' At thickness 6 the stroke reaches about 3 px either side of its centre, so a pixel 4 px
        ' below must not be blue.
        Assert.NotEqual(Color.Blue.ToArgb(), screenColour(area.Left + 100, y + 4))
        Room.onUi(Sub() Tools.myProjectingContourForm.clearDrawingButton.PerformClick())
        Room.waitFor(Function() screenColour(area.Left + 100, y) <> Color.Blue.ToArgb())
    End Sub

    Private Function screenColour(ByVal x As Integer, ByVal y As Integer) As Integer
        ' Copies the single screen pixel at (x, y) into a 1×1 bitmap and returns its ARGB value,
        ' so it can be compared with Color.Blue.ToArgb().
        Using shot As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(shot)
            g.CopyFromScreen(x, y, 0, 0, New Size(1, 1))
            Return shot.GetPixel(0, 0).ToArgb()
        End Using
    End Function

    <Fact>
    Public Sub EngineCloseMessageClosesTheProjector()
        ' With the pointer on the Projector, WM_USER + 1 is Mono's mouse-enter.
        Room.xdotool("mousemove 1270 1010")
        ' When closingOldProj is set, the first WM_USER + 1 is used up by the old Projector's
        ' close. The test sends one, waits for the flag to clear and checks that the form is still
        ' open before sending the close that counts.
        Dim absorbed As Boolean = ProjectionTools.closingOldProj
        If absorbed Then
            ' An old Projector's close was posted at start: the first close message is that one.
            Tools.PostMessage(Tools.myHwnd, Tools.WM_USER + 1, IntPtr.Zero, IntPtr.Zero)
            Room.waitFor(Function() Not ProjectionTools.closingOldProj)
            Assert.False(closed())
        End If
        Dim mark As Integer = Room.mark()
        Tools.PostMessage(Tools.myHwnd, Tools.WM_USER + 1, IntPtr.Zero, IntPtr.Zero)
        Room.waitForCall("onProjectorClosing", mark)
        Room.waitFor(AddressOf closed, False)
    End Sub

    <Fact>
    Public Sub TrayExitTellsTheRoomAndCloses()
        projecting()
        Dim mark As Integer = Room.mark()
        Room.onUi(Sub() Tools.form1.mnuExit.PerformClick())
        Room.waitForCall("onProjectorClosing", mark)
        Room.waitFor(AddressOf closed, False)
        Assert.Equal(IntPtr.Zero, Room.engineWindow())
    End Sub

    <Fact>
    Public Sub ClosingWhileProjectingAsksAndGoesOnOnlyOnYes()
        projecting()
        Dim mark As Integer = Room.mark()
        ' Close is queued rather than awaited, because it brings up a Projector message box that
        ' the test must answer from outside the UI thread.
        Room.onUiLater(Sub() Tools.form1.Close())
        Room.waitForCall("onProjectorClosing", mark)
        ' Dismissing the box without choosing Yes must keep the Projector open and still
        ' projecting.
        Room.closeMessageBox("Projector")
        Room.waitFor(Function() Not FlashModule.alreadyNotified)
        Assert.False(closed())
        Assert.True(ProjectionTools.projecting)

        mark = Room.mark()
        Room.onUiLater(Sub() Tools.form1.Close())
        Room.waitForCall("onProjectorClosing", mark)
        ' Focuses the box and presses Return to answer Yes, which lets the close go ahead and ends
        ' the engine.
        Room.xdotool("windowfocus --sync " & Room.messageBox("Projector").ToInt64() & " key Return")
        Room.waitFor(AddressOf closed, False)
        Room.waitFor(Function() Room.engineWindow() = IntPtr.Zero, False)
    End Sub

    <Fact>
    Public Sub EndRoomEndsTheProjectionAndCloses()
        projecting()
        Dim mark As Integer = Room.mark()
        Room.send("endRoom")
        Room.waitForCall("onProjectorClosing", mark)
        Room.waitFor(AddressOf closed, False)
        Assert.Equal(IntPtr.Zero, Room.engineWindow())
    End Sub

    <Fact>
    Public Sub FailingRoomConnectionShowsAnErrorAndCloses()
        Dim mark As Integer = Room.mark()
        Room.send("onFMSConnectionFailing")
        ' The Error box has to be closed before the onProjectorClosing call is expected.
        Room.closeMessageBox("Error")
        Room.waitForCall("onProjectorClosing", mark)
        Room.waitFor(AddressOf closed, False)
    End Sub
End Class
