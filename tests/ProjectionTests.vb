''' <summary>
''' The projector tab's jobs, from the room and from the buttons, with op4.exe's stand-in running.
''' </summary>
Public Class ProjectionTests
    Private Const SLIDES_TITLE As String = "Quarterly Slides"

    Public Sub New()
        ' Each test starts from an idle Projector: no projection, no contour, and no engine
        ' window.
        Room.idle()
    End Sub

    ''' <summary>
    ''' The projecting contour's screen rectangle, read on the UI thread.
    ''' </summary>
    Private Function contourBounds() As Rectangle
        Return Room.onUi(Function() Tools.myProjectingContourForm.Bounds)
    End Function

    ''' <summary>
    ''' The contour stands 4 px outside the window's rectangle, with its 28 px strip above.
    ''' </summary>
    Private Function around(ByVal hwnd As IntPtr) As Rectangle
        ' GetWindowRect gives the window's outer edges, so the contour rectangle is 4 px wider on
        ' each side and 32 px (28 + 4) taller at the top; for example, a window whose left edge is
        ' at x 350 gives a contour Left of 346.
        Dim r As ProjectionTools.RECT2
        Tools.GetWindowRect(hwnd, r)
        Return Rectangle.FromLTRB(r.left - 4, r.top - 32, r.right + 4, r.bottom + 4)
    End Function

    Private Function title() As String
        ' The title is stored padded with NULs and spaces, so only the trailing padding is trimmed
        ' before comparing.
        Return ProjectionTools.projectedAreaTitle.TrimEnd(ChrW(0), " "c)
    End Function

    Private Sub waitForEngine(ByVal since As Integer)
        ' Only a red5OPReady line written after the given mark counts, so a call left over from an
        ' earlier engine cannot satisfy the wait.
        Room.waitForCall("red5OPReady", since)
    End Sub

    <Fact>
    Public Sub ProjectMonitorStartsTheEngineOnThatMonitor()
        ' The mark is taken before the send so that only the calls caused by this send are
        ' searched.
        Dim mark As Integer = Room.mark()
        Room.send("projectMonitor", "1")
        waitForEngine(mark)
        ' Monitor 1 is the primary screen, so the contour covers its bounds exactly.
        Assert.Equal(Room.onUi(Function() Windows.Forms.Screen.PrimaryScreen.Bounds), contourBounds())
        Dim myHwnd As String = Room.onUi(Function() Tools.myHwnd.ToString())
        ' 42 and 5900/5901 match the room id and ports that sendRoomSettings passed in; the two
        ' handles are the Projector's own window and the room's window.
        Assert.Equal({"42", myHwnd, Tools.SCHWND.ToString(), "0", "1", "1", "1", "0", "5900", "5901", "1234", "1", "1", "1"}, Room.engineFields())
        Room.waitForCall("onInitProjection", mark)

        mark = Room.mark()
        ' Monitor -1 produces the same target fields and "Desktop" title as a full-screen
        ' projection with one monitor.
        Room.send("projectMonitor", "-1")
        waitForEngine(mark)
        ' The fields from index 11 onward change with what is projected: {"1","1","1"} for monitor
        ' 1, {"3","-1"} for the desktop, and {"0", handle} for a window.
        Assert.Equal({"3", "-1"}, Room.engineFields().Skip(11))
        Assert.Equal("Desktop", ProjectionTools.projectedAreaTitle)
    End Sub

    <Fact>
    Public Sub ProjectFullScreenWithOneMonitorProjectsTheDesktop()
        Dim mark As Integer = Room.mark()
        Room.onUi(Sub() Tools.form1.projectFullScreenButton.PerformClick())
        waitForEngine(mark)
        Assert.Equal({"3", "-1"}, Room.engineFields().Skip(11))
        ' On the full desktop, the contour covers the whole virtual screen, not only the primary
        ' monitor.
        Assert.Equal(Room.onUi(Function() SystemInformation.VirtualScreen), contourBounds())
    End Sub

    <Fact>
    Public Sub DisplayMonitorLabelsShowsEachMonitorsNumberForFiveSeconds()
        Room.send("displayMonitorLabels")
        ' One monitor gives exactly one label in arrMonIDs.
        Room.waitFor(Function() ProjectionTools.arrMonIDs.Count = 1 AndAlso CType(ProjectionTools.arrMonIDs(0), MonitorID).Visible)
        Dim label As MonitorID = Room.onUi(Function() CType(ProjectionTools.arrMonIDs(0), MonitorID))
        Assert.Equal(1, Room.onUi(Function() label.id))
        ' The 8000 ms timeout leaves a margin over the five seconds that the label stays up.
        Room.waitFor(Function() Not label.Visible, True, 8000)
    End Sub

    <Fact>
    Public Sub ProjectionStartedShowsTheTitleAndThePen()
        Dim mark As Integer = Room.mark()
        Room.send("projectFullScreen")
        waitForEngine(mark)
        ' projectionStarted only marks the projection as running once the engine has reported that
        ' it is ready.
        Room.send("projectionStarted")
        Room.waitFor(Function() ProjectionTools.projecting)
        Assert.Equal("Showing: Desktop", Room.onUi(Function() Tools.form1.notificationLabel.Text))
        ' The pen on the contour and the STOP button must both be visible.
        Assert.True(Room.onUi(Function() Tools.myProjectingContourForm.penBox.Visible And Tools.form1.stopProjectionButton.Visible))
    End Sub

    <Fact>
    Public Sub ProjectRegionFromTheRoomShowsTheRegionFormAndProjectsIt()
        Room.send("projectRegion", "200", "150", "400", "300")
        Room.waitFor(Function() Tools.frmRegion IsNot Nothing AndAlso Tools.frmRegion.Visible)
        ' The width and height are read back from the form, so the later checks use the size the
        ' form really has.
        Dim region As Rectangle = Room.onUi(Function() Tools.frmRegion.Bounds)
        Assert.Equal(New Drawing.Point(200, 150), region.Location)
        Dim mark As Integer = Room.mark()
        Room.onUi(Sub() Tools.frmRegion.btnProject.PerformClick())
        ' setRegionSettings reports the region as four numbers: x, y, width and height.
        Assert.Contains("<number>200</number><number>150</number><number>" & region.Width & "</number><number>" & region.Height & "</number>",
                        Room.waitForCall("setRegionSettings", mark))
        waitForEngine(mark)
        Dim drafting As String = Room.onUi(Function() Tools.myDraftingContourForm.Handle.ToString())
        ' For a region, fields 11 and 12 are "0" and the drafting contour's handle, the same shape
        ' as a window projection with the drafting contour as the window.
        Assert.Equal({"1", "1", "1", "0", "5900", "5901", "1234", "0", drafting}, Room.engineFields().Skip(4))
        Assert.Equal("Selected Region", ProjectionTools.projectedAreaTitle)
        ' The region form hides once the region is projected.
        Assert.False(Room.onUi(Function() Tools.frmRegion.Visible))
    End Sub

    <Fact>
    Public Sub RegionButtonShowsTheRegionFormAndCancelHidesIt()
        Room.onUi(Sub() Tools.form1.projectRegionButton.PerformClick())
        Room.waitFor(Function() Tools.frmRegion IsNot Nothing AndAlso Tools.frmRegion.Visible)
        Room.onUi(Sub() Tools.frmRegion.btnCancel.PerformClick())
        Room.waitFor(Function() Not Tools.frmRegion.Visible)
        ' Cancelling starts no engine, so no window titled "Projector Tray Icon42" exists.
        Assert.Equal(IntPtr.Zero, Room.engineWindow())
    End Sub

    <Fact>
    Public Sub GetApplicationsSendsTheTitledWindowsAndProjectApplicationProjectsOne()
        Dim slides As IntPtr = Room.openWindow(SLIDES_TITLE, New Rectangle(300, 300, 400, 300))
        ' The 80×40 window must be left out of the sent list, while the larger window is listed.
        Room.openWindow("Tiny", New Rectangle(50, 700, 80, 40))
        Dim mark As Integer = Room.mark()
        Room.send("getApplications")
        Dim sent As String = Room.waitForCall("sendApplications", mark)
        ' Each listed window is sent as its title followed by its handle as a number.
        Assert.Contains("<string>" & SLIDES_TITLE & "</string><number>" & slides.ToInt32() & "</number>", sent)
        Assert.DoesNotContain("Tiny", sent)

        ' The handle is passed as the decimal text of its Int32 value, the same form
        ' sendApplications reports.
        Room.send("projectApplication", slides.ToInt32().ToString())
        waitForEngine(mark)
        Assert.Equal({"0", slides.ToString()}, Room.engineFields().Skip(11))
        Assert.Equal(SLIDES_TITLE, title())
        Assert.Equal(around(slides), contourBounds())
    End Sub

    <Fact>
    Public Sub WithParentWindowsOnAWindowWithNoTitledAncestorIsProjectedItself()
        Dim untitled As IntPtr = Room.openWindow("Untitled", New Rectangle(300, 300, 400, 300))
        ' The title is cleared only after openWindow, because openWindow finds the window by its
        ' title.
        Room.onUi(Sub() Room.window("Untitled").Text = "")
        ' The sixth boolean sets projectParentWindows, in the argument order that RoomBridgeTests
        ' checks.
        Room.send("sendProjectionSettings", False, False, False, False, False, True, False, "16", False)
        Room.waitFor(Function() Preferences.projectParentWindows)
        Try
            Dim mark As Integer = Room.mark()
            Room.send("projectApplication", untitled.ToInt32().ToString())
            waitForEngine(mark)
            Assert.Equal({"0", untitled.ToString()}, Room.engineFields().Skip(11))
            ' With no titled window to fall back on, the window itself is projected under this
            ' fixed title.
            Assert.Equal("part of a window", title())
        Finally
            ' Preferences are shared by every test, so the defaults are restored even when an
            ' assertion fails.
            Room.send("sendProjectionSettings", False, False, False, False, False, False, False, "24", False)
            Room.waitFor(Function() Not Preferences.projectParentWindows, False)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectApplicationRestoresAMinimisedWindowFirst()
        Dim slides As IntPtr = Room.openWindow(SLIDES_TITLE, New Rectangle(300, 300, 400, 300))
        ' The window is minimised outside the UI thread, through the window API.
        Tools.ShowWindow(slides, Tools.SW_MINIMIZE)
        Assert.True(Tools.IsIconic(slides))
        Dim mark As Integer = Room.mark()
        Room.send("projectApplication", slides.ToInt32().ToString())
        ' This notification shows while the Projector brings the window back, before the engine is
        ' ready.
        Room.waitFor(Function() Tools.form1.notificationLabel.Text = "Showing window...")
        Assert.False(Tools.IsIconic(slides))
        waitForEngine(mark)
        Assert.Equal({"0", slides.ToString()}, Room.engineFields().Skip(11))
    End Sub

    <Fact>
    Public Sub ProjectFromListMenuProjectsTheChosenWindow()
        Dim slides As IntPtr = Room.openWindow(SLIDES_TITLE, New Rectangle(300, 300, 400, 300))
        ' BeginInvoke is used because the popup menu holds the UI thread until an item is chosen,
        ' so Invoke would not return.
        Room.onUiLater(Sub() Tools.form1.projectFromListButton.PerformClick())
        ' The menu is a separate X window titled "Menu PopUp", and it is only clickable once
        ' mapped.
        Room.waitFor(Function() Room.shown(Tools.FindWindow(Nothing, "Menu PopUp")), False)
        Dim items As List(Of MenuItem) = Room.onUi(Function() Tools.form1.ApplicationMenu.MenuItems.Cast(Of MenuItem).ToList())
        Dim index As Integer = items.FindIndex(Function(item) item.Text.StartsWith(SLIDES_TITLE))
        Dim menu As ProjectionTools.RECT2
        Tools.GetWindowRect(Tools.FindWindow(Nothing, "Menu PopUp"), menu)
        Dim mark As Integer = Room.mark()
        ' The items share the menu's height, one under the other.
        Room.xdotool("mousemove " & menu.left + 20 & " " & CInt(menu.top + (index + 0.5) * (menu.bottom - menu.top) / items.Count) & " click 1")
        waitForEngine(mark)
        ' The menu window closes after the click.
        Room.waitFor(Function() Tools.FindWindow(Nothing, "Menu PopUp") = IntPtr.Zero, False)
        Assert.Equal({"0", slides.ToString()}, Room.engineFields().Skip(11))
    End Sub

    <Fact>
    Public Sub WandDraggedOntoAWindowProjectsIt()
        ' The drop point (700, 560) lies inside this window's 500–900 × 400–700 area.
        Dim slides As IntPtr = Room.openWindow(SLIDES_TITLE, New Rectangle(500, 400, 400, 300))
        Dim mark As Integer = Room.mark()
        ' Once over the window the drafting contour covers it, and X has no see-through windows to
        ' point through, so the drop follows a single move.
        Room.dragWand(Tools.form1.projectWand, 700, 560)
        waitForEngine(mark)
        Assert.Equal(SLIDES_TITLE, title())
        ' The check uses the window that the Projector recorded under the pointer at the drop.
        Assert.Equal(around(ProjectionTools.pointedWindowHwnd), contourBounds())
    End Sub

    <Fact>
    Public Sub TheContourFollowsAProjectedWindowAndAResizeIsReportedOnce()
        Dim slides As IntPtr = Room.openWindow(SLIDES_TITLE, New Rectangle(300, 300, 400, 300))
        Dim mark As Integer = Room.mark()
        Room.send("projectApplication", slides.ToInt32().ToString())
        waitForEngine(mark)
        ' The Graphics used for the current drawing is kept, so that it can be checked after the
        ' contour redraws.
        Dim drawnWith As Graphics = Room.onUi(Function() Tools.myProjectingContourForm.formGraphics)
        Room.onUi(Sub() Room.window(SLIDES_TITLE).Location = New Drawing.Point(350, 320))
        ' After the move to x 350, the contour follows to 350 − 4 = 346.
        Room.waitFor(Function() Tools.myProjectingContourForm.Left = 346 And Tools.myProjectingContourForm.Bounds = around(slides))
        ' Each redraw lets the graphics it replaces go.
        Assert.Throws(Of ArgumentException)(Function() drawnWith.DpiX)

        mark = Room.mark()
        ' Two resizes 400 ms apart must produce a single report carrying the final size.
        Room.onUi(Sub() Room.window(SLIDES_TITLE).Size = New Size(450, 320))
        Threading.Thread.Sleep(400)
        Room.onUi(Sub() Room.window(SLIDES_TITLE).Size = New Size(500, 340))
        Dim resized As String = Room.waitForCall("red5ProjectedWindowResized", mark)
        Dim r As ProjectionTools.RECT2
        Tools.GetWindowRect(slides, r)
        ' The reported size is the outer size from GetWindowRect, not the form's client size.
        Assert.Contains("<number>" & r.right - r.left & "</number><number>" & r.bottom - r.top & "</number>", resized)
        ' The extra wait gives any second report time to arrive before the calls are counted.
        Threading.Thread.Sleep(1500)
        Assert.Equal(1, Room.callsSince("red5ProjectedWindowResized", mark))
        ' Pauses are still expected for at least two calls, even though the resize is reported
        ' only once.
        Assert.True(Room.callsSince("red5ReprojectingWindow_Pause", mark) >= 2)
        Assert.Equal(around(slides), contourBounds())
    End Sub

    <Fact>
    Public Sub ASecondProjectionRetargetsTheRunningEngineToTheNewWindow()
        Dim slides As IntPtr = Room.openWindow(SLIDES_TITLE, New Rectangle(300, 300, 400, 300))
        Dim mark As Integer = Room.mark()
        Room.send("projectFullScreen")
        waitForEngine(mark)
        Room.send("projectionStarted")
        Room.waitFor(Function() ProjectionTools.projecting)
        Dim engine As IntPtr = Room.engineWindow()
        mark = Room.mark()
        Room.send("projectApplication", slides.ToInt32().ToString())
        ' Retargeting a running projection pauses and then resumes the engine rather than starting
        ' a new one, so the engine window stays the same.
        Room.waitForCall("red5ReprojectingWindow_Pause", mark)
        Room.waitForCall("red5ReprojectingWindow_Resume", mark)
        Assert.Equal(engine, Room.engineWindow())
        ' The short sleep lets the retargeting settle before the window is moved.
        Threading.Thread.Sleep(500)
        ' The engine now follows the new window.
        Room.onUi(Sub() Room.window(SLIDES_TITLE).Location = New Drawing.Point(350, 320))
        Room.waitFor(Function() Tools.myProjectingContourForm.Left = 346 And Tools.myProjectingContourForm.Bounds = around(slides))
    End Sub

    <Fact>
    Public Sub RestartProjectionRetargetsTheRunningEngine()
        Dim slides As IntPtr = Room.openWindow(SLIDES_TITLE, New Rectangle(300, 300, 400, 300))
        Dim other As IntPtr = Room.openWindow("Spreadsheet", New Rectangle(100, 500, 300, 200))
        Dim mark As Integer = Room.mark()
        Room.send("projectApplication", slides.ToInt32().ToString())
        waitForEngine(mark)
        Room.onUi(Sub()
                      ' restartProjection reads pointedWindowHwnd, so the new target is set before
                      ' the call, on the UI thread.
                      ProjectionTools.pointedWindowHwnd = other
                      ProjectionTools.restartProjection()
                  End Sub)
        Threading.Thread.Sleep(500)
        ' The engine now follows the other window.
        Room.onUi(Sub() Room.window("Spreadsheet").Location = New Drawing.Point(120, 520))
        ' The Spreadsheet window moved to x 120 gives a contour Left of 116, proving the contour
        ' follows the new window and not the first.
        Room.waitFor(Function() Tools.myProjectingContourForm.Left = 116 And Tools.myProjectingContourForm.Bounds = around(other))
    End Sub
End Class
