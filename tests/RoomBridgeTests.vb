Imports System.IO

''' <summary>
''' Room calls raised through the Flash stand-in into MainForm's FlashCall handler.
''' </summary>
Public Class RoomBridgeTests
    Public Sub New()
        ' Start only resets the tab when the Projector is already running, so every test shares
        ' one Projector and its Preferences.
        Room.start()
    End Sub

    <Fact>
    Public Sub StartLoadsTheRoomMovieWithTheConnectionValues()
        ' Both values were read in start, before the movie was replaced with the test movie.
        Assert.Equal(Tools.baseDir & "projector.swf", Room.loadedMovie)
        Assert.Equal("userNo=7&vsRtmp=rtmp://127.0.0.1/live&vs=127.0.0.1&vsPort=1935&roomID=42", Room.loadedFlashVars)
    End Sub

    <Fact>
    Public Sub SendProjectionSettingsFillsPreferencesInOrder()
        ' The arguments map in order to noSound, removeWallPaper, noPenOnProjectedArea,
        ' hideOtherWindows, ShowOnlyVisibleWindowsInList, projectParentWindows, useDriver,
        ' bitsPerPixel as text, and disableAero.
        Room.send("sendProjectionSettings", True, False, True, False, True, False, True, "16", False)
        ' Waiting for bitsPerPixel to change shows the call has been handled before the other
        ' flags are read.
        Room.waitFor(Function() Preferences.bitsPerPixel = 16)
        Assert.Equal({True, False, True, False, True, False, True, False},
                     {Preferences.noSound, Preferences.removeWallPaper, Preferences.noPenOnProjectedArea, Preferences.hideOtherWindows,
                      Preferences.ShowOnlyVisibleWindowsInList, Preferences.projectParentWindows, Preferences.useDriver, Preferences.disableAero})
        ' The defaults are sent back because later tests read the same shared Preferences.
        Room.send("sendProjectionSettings", False, False, False, False, False, False, False, "24", False)
        Room.waitFor(Function() Preferences.bitsPerPixel = 24)
    End Sub

    <Fact>
    Public Sub SendDrawingSettingsSetsPenColourAndThickness()
        ' The colour arrives as ARGB integer text; the assertion pins it to Color.Blue.
        Room.send("sendDrawingSettings", "-16776961", "5")
        Room.waitFor(Function() Preferences.penThickness = 5)
        Assert.Equal(Color.Blue.ToArgb(), Preferences.penColor)
    End Sub

    <Fact>
    Public Sub AddLogWritesTheRoomsLineToTheLog()
        Room.send("addLog", "hello from the room")
        ' The room's text appears in the interface log after the "** ISP: " prefix.
        Room.waitFor(Function() File.ReadAllText(Tools.logDir & "projectorInterfaceLog.txt").Contains("** ISP: hello from the room"))
    End Sub

    <Fact>
    Public Sub OperatorSettingsShowTheProjectionButtonsAndFindTheRoomsWindow()
        ' The room's window is found by the "Web Conference - " prefix followed by the room name
        ' from the settings.
        Dim conference As IntPtr = Room.openWindow("Web Conference - " & Room.ROOM_NAME, New Rectangle(600, 50, 300, 200))
        ' Clearing SCHWND makes the wait prove that these settings looked the window up again.
        Tools.SCHWND = IntPtr.Zero
        Room.sendRoomSettings(True)
        Room.waitFor(Function() Tools.SCHWND = conference)
        Assert.True(Room.onUi(Function() Tools.form1.projectWand.Visible And Tools.form1.projectFullScreenButton.Visible And
                                         Tools.form1.projectRegionButton.Visible And Tools.form1.projectFromListButton.Visible And Tools.form1.TabControl1.Enabled))
    End Sub

    <Fact>
    Public Sub AttendeeSettingsProjectThePrimaryMonitorTwoSecondsLater()
        ' Idling first ensures that the projection is started by these attendee settings and not
        ' left over.
        Room.idle()
        Dim mark As Integer = Room.mark()
        Dim sent As Date = Date.Now
        Room.sendRoomSettings(False)
        Room.waitForCall("onInitProjection", mark)
        ' Projection starts only after a delay; more than 1.5 s allows for timer slack around the
        ' two seconds.
        Assert.True(Date.Now - sent > TimeSpan.FromSeconds(1.5))
        Room.waitForCall("red5OPReady", mark)
        Assert.Equal(ProjectionTools.PRFS_MONITOR, ProjectionTools.projectFS)
        ' The same target fields as projectMonitor with monitor 1.
        Assert.Equal({"1", "1", "1"}, Room.engineFields().Skip(11))
        ' Stopping and resending operator settings returns the shared Projector to the state the
        ' other tests expect.
        Room.idle()
        Room.sendRoomSettings(True)
    End Sub

    <Fact>
    Public Sub ShowYourselfPlacesTheProjectorWhereTheRoomSays()
        Room.send("showYourself")
        ' The form must be visible and at the stored Projector position.
        Room.waitFor(Function() Tools.form1.Visible AndAlso Tools.form1.Location = New Drawing.Point(Preferences.ProjectorX, Preferences.ProjectorY))
    End Sub
End Class
