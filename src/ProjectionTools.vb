Imports System.Runtime.InteropServices
Imports System.Xml.XPath
Imports System.Linq
Imports System.Threading

Partial Module ProjectionTools

    ''' <summary>
    ''' Edges, not a size: width is right - left and height is bottom - top.
    ''' </summary>
    Public Structure RECT2
        Dim left As Integer
        Dim top As Integer
        Dim right As Integer
        Dim bottom As Integer
    End Structure

    ''' <summary>
    ''' startOP and restartProjection choose their arguments by these values. projectFS is also
    ''' passed to op4.exe as a number, so the values must not change.
    ''' </summary>
    Public Const PRFS_NONE = 0
    Public Const PRFS_MONITOR = 1
    Public Const PRFS_PRIMARY = 2
    Public Const PRFS_FULL = 3

    Public oldWndProc As Long
    Public mousePT As Tools.POINT
    Public hCursor As IntPtr


    ' _ Variable to store information about OP deployment to a monitor. _

    Public monX As Long
    ''' <summary>
    ''' For a monitor these hold a point one pixel inside it; for the pointed desktop they hold the
    ''' mouse point. restartProjection packs them as monX * 65536 + monY.
    ''' </summary>
    Public monY As Long

    '_ Variables used to display a new "Connecting..." message on the Area Panel if the connection is taking too much time.

    Public tryingToConnect As Long
    Public tryingToConnectInterval As Long
    Public maxTryingToConnect As Long

    Public projectedAreaTitle As String
    Public title As String
    Public pointedWindowHwnd As IntPtr
    Public endingProgram As Boolean
    Public doResetProjection As Boolean
    Public endIt As Boolean
    Public removeLabel As Boolean
    Public imageServerIPs As String
    Public loggedin As Boolean
    Public projecting As Boolean
    Public driverIsBeingUsed As Boolean = True
    Public mouseIsDown As Boolean
    Public removingOldOP As Boolean
    Public closingOldProj As Boolean
    Public numImageServerConnections As Integer

    Public recordingPath As String
    Public projectFS As Integer

    Public arrMonIDs As New ArrayList()

    Public anotherPresenterProjected As Boolean = False


    Public timerMon As System.Windows.Forms.Timer
    Public monitors() As MonitorInfo

    ' _ Used to project the pointed window when the user cliks. This
    '     is used when tthis projection module is called by Firefox. _

    Public Sub projectPointedWindow_helper(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        projectPointedWindow(True)
    End Sub

    ' _ Projects the window that is pointed at by the mouse cursor. _

    Public Sub projectPointedWindow(Optional ByVal worked As Boolean = True)
        projectFS = PRFS_NONE
        ' True when projectRegion or projectMonitor set the handle to the drafting form. In that
        ' case the caller has already filled selectedRegion, and it is not overwritten.
        Dim dc As Boolean = pointedWindowHwnd.Equals(myDraftingContourForm.Handle)
        ' Reset for window projection; handleWhenPointedWindowIsDesktop may set them again.
        monX = -1
        monY = -1
        If (dc = False) Then
            projectedAreaTitle = getPointedWindowTitle()
            ' Read after the title, which may have replaced the window by its titled ancestor.
            Tools.GetWindowRect(pointedWindowHwnd, selectedRegion)
            Tools.addLog("Projected area title is (" & projectedAreaTitle & ")")
            ' A leading Chr(0) is treated as an empty title. The returned buffer starts as
            ' Space(255), so Chars(0) has a character to read.
            Select Case projectedAreaTitle.Chars(0)
                Case Chr(0)
                    projectedAreaTitle = "part of a window"
                Case Else

                    '_ Projector: Projects the window under the mouse includes folder views. _

                    If (projectedAreaTitle.StartsWith("FolderView")) Then
                        handleWhenPointedWindowIsDesktop()
                    End If
            End Select
        Else
            projectedAreaTitle = "Selected Region"
        End If
        initProjection()
    End Sub

    ''' <summary>
    ''' Nothing projects the whole virtual screen (PRFS_FULL); a screen projects that monitor
    ''' (PRFS_MONITOR).
    ''' </summary>
    Public Sub projectMonitor(ByVal monitor As System.Windows.Forms.Screen)
        '_ Projector: Closes opened monitor identifying forms. Do this OUTSIDE the
        '             thread to avoid race condition. _
        closeMonitorIDForms()

        '_ Set the selectedRegion rectangle to the size of the monitor or the virtual screen. _

        If (monitor Is Nothing) Then
            projectFS = PRFS_FULL
            projectedAreaTitle = "Desktop"
        Else
            projectFS = PRFS_MONITOR

            ' The one-pixel offset puts the point inside the monitor: bounds at (1920, 0) give
            ' (1921, 1).
            monX = monitor.Bounds.X + 1
            monY = monitor.Bounds.Y + 1
            ' "\\.\DISPLAY2" becomes "Monitor 2".
            projectedAreaTitle = "Monitor " & monitor.DeviceName.Replace("\\.\DISPLAY", "")

        End If

        If (monitor Is Nothing) Then
            selectedRegion.left = SystemInformation.VirtualScreen.Left
            selectedRegion.right = SystemInformation.VirtualScreen.Right
            selectedRegion.top = SystemInformation.VirtualScreen.Top
            selectedRegion.bottom = SystemInformation.VirtualScreen.Bottom
        Else
            selectedRegion.left = monitor.Bounds.Left
            selectedRegion.right = monitor.Bounds.Right
            selectedRegion.top = monitor.Bounds.Top
            selectedRegion.bottom = monitor.Bounds.Bottom
        End If
        '_ Set the projection drafting area to the selected region (the monitor). _

        Dim margin As Integer = 4

        ' Insets the drafting form from the monitor edges: x + 8, y + 64, width - 16, height - 72.
        ' A 1920 x 1080 monitor at (0, 0) gives (8, 64) and 1904 x 1008.
        myDraftingContourForm.resizeWindow(selectedRegion.left + 2 * margin, _
                        selectedRegion.top + 2 * (DRAWING_MENU_HEIGHT + margin), _
                        selectedRegion.right - selectedRegion.left - 16, _
                        selectedRegion.bottom - selectedRegion.top - 72)

        ' Makes projectingRegion() return 1 and makes redrawProjectingContour read the drafting
        ' form's rectangle.
        pointedWindowHwnd = myDraftingContourForm.Handle

        '_ Intitialize the projection. _

        initProjection()
    End Sub

    ' _ Projects the primary monitor. _

    Public Sub attendeeProject(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        projectMonitor(Screen.PrimaryScreen)
    End Sub

    ' _ Initialize the projection, regardless the the selected region is a window or monitor. _

    Private Sub initProjection()
        
        ' Sends WM_CLOSE to any tray window for this room left from an earlier start, unless a
        ' projection runs: that one is re-targeted below.
        If Not projecting Then closeOP()


        If (Preferences.useInternalProjector) Then
            FlashModule.sendNotification(ProjectorNotification.CONNECTING)
        Else
            updateProjectorLocation()
            setNotification(True, "Connecting...", NT_CONNECTING)

            FlashModule.onInitProjection()
        End If

        ' The contour covers the full selectedRegion, not the inset drafting area.
        myProjectingContourForm.resizeWindow(selectedRegion.left, selectedRegion.top, _
                       selectedRegion.right - selectedRegion.left, _
                       selectedRegion.bottom - selectedRegion.top)

        myProjectingContourForm.resetPen(CONTOUR_PROJECTING)

        myProjectingContourForm.draw()
        myProjectingContourForm.draw()

        ' Starts op4.exe when nothing is projecting. Otherwise it pauses, and restartProjection
        ' re-targets the running process 1500 ms later.
        If Not projecting Then
            form1.stopProjectionButton.Visible = True
            startOP()
        Else 'stop image server, then start OP
            stopProjectionTemporarily()
        End If

    End Sub

    ' _ Redraw the rectangle. If repeatedly clicking the projection, 
    '     draw last rectangle. This fixes a bug when projecting attendees'
    '     screen. _

    Public Sub redrawProjectingContour()
        addLog("Redrawing contour!")
        ' Rereads the rectangle from the handle, so the contour follows a window that has moved.
        Tools.GetWindowRect(pointedWindowHwnd, selectedRegion)
        myProjectingContourForm.resizeWindow(selectedRegion.left, selectedRegion.top, _
                   selectedRegion.right - selectedRegion.left, _
                   selectedRegion.bottom - selectedRegion.top)

        myProjectingContourForm.resetPen(CONTOUR_PROJECTING)

        myProjectingContourForm.draw()
        myProjectingContourForm.draw()

        Exit Sub
    End Sub

    Public Sub resetAfterProjectionStopped(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        projecting = False
        screenSaver(True)

    End Sub

    ' _ Projects the region that the user just selected. _

    Public Sub projectRegion(ByVal worked As Boolean)
        ' Moves the top edge down 28 pixels and keeps the bottom edge. Top 100 and height 300
        ' become top 128 and height 272.
        myDraftingContourForm.resizeWindow(selectedRegion.left, _
                     selectedRegion.top + DRAWING_MENU_HEIGHT, _
                     selectedRegion.right - selectedRegion.left, _
                     selectedRegion.bottom - selectedRegion.top - DRAWING_MENU_HEIGHT)
        pointedWindowHwnd = myDraftingContourForm.Handle

        ' With the drafting handle set, projectPointedWindow keeps selectedRegion and uses the
        ' title "Selected Region".
        projectPointedWindow(True)
    End Sub

    ' _ Returns the title of the window the user has just pointed at. _

    Private Function getPointedWindowTitle() As String
        Dim title As String
        Dim checkTitle

        title = Space(255)
        checkTitle = Tools.GetWindowText(pointedWindowHwnd, title, 255)

        ' _ Projector: Projects the parent window if necessary. _

        If (Preferences.projectParentWindows = True) Then
            ' Replaces pointedWindowHwnd with the first ancestor that has title text, so capture
            ' and focus then apply to that ancestor. With no titled ancestor it stops at the top.
            While (checkTitle <= 0) And Not Tools.GetParent(pointedWindowHwnd).Equals(IntPtr.Zero)
                pointedWindowHwnd = Tools.GetParent(pointedWindowHwnd)
                checkTitle = Tools.GetWindowText(pointedWindowHwnd, title, 255)
            End While
        End If

        Return title
    End Function

    ' _ Handle the situation when the desktop is selected: the window pointed
    '     by the mouse is the desktop. _

    Private Sub handleWhenPointedWindowIsDesktop()
        '_ Determine if the window pointed to is a desktop. _

        If Tools.GetNextWindow(pointedWindowHwnd, GW_HWNDNEXT).Equals(IntPtr.Zero) Then
            projectedAreaTitle = "Desktop"
            projectFS = PRFS_MONITOR
            ' Desktop mode is sent with the last mouse point instead of a window handle.
            monX = mousePT.x
            monY = mousePT.y
        End If
    End Sub

    ' _ Set the focus on the projected window. _

    Public Sub setProjectedWindowFocus(ByVal h As IntPtr)
        Dim winThreadId As Integer = Tools.GetWindowThreadProcessId(h, IntPtr.Zero)
        ' Input is attached only for the SetForegroundWindow call and detached right after it.
        Tools.AttachThreadInput(winThreadId, AppDomain.GetCurrentThreadId(), True)
        Tools.SetForegroundWindow(h)
        Tools.AttachThreadInput(winThreadId, AppDomain.GetCurrentThreadId(), False)
    End Sub

    ' _ Tests if another instance of OP running. If another OP is running, stop it. _

    Public Sub testAnotherOP()
        ' Both flags are raised only while the old instance is stopped, and both are always reset
        ' to False afterwards.
        projecting = True

        removingOldOP = True

        If sendMsgToOP(WM_CLOSE, 0) Then
            stopProjection()
        End If

        projecting = False
        removingOldOP = False
    End Sub

    ' _ If an old instance of OP was not closed, close it. _

    Public Sub checkNoOtherProjectorRunning()
        Dim hOP As IntPtr
        hOP = Tools.FindWindow(vbNullString, title)
        If Not hOP.Equals(IntPtr.Zero) Then
            ' closingOldProj stays True after posting; nothing here resets it.
            closingOldProj = True
            Tools.PostMessage(hOP, WM_USER + 1, IntPtr.Zero, IntPtr.Zero)
        End If
    End Sub

    ' _ Projector: Posts a message to the projector's tray window. _

    Public Function sendMsgToOP(ByVal m As Long, Optional ByVal param As Long = 0) As Boolean
        addLog("About to send message to op.")
        Dim op, msgOP As IntPtr
        ' Room ID 42 targets "Projector Tray Icon42", so only this room's instance is reached.
        ' True means the window was found, not that the message was handled.
        Dim OPtitle As String = "Projector Tray Icon" & Preferences.roomID
        op = Tools.FindWindow(vbNullString, OPtitle)
        addLog(OPtitle & ", hwnd = " & op.ToInt32)
        If op.ToInt32 <> 0 Then
            msgOP = New IntPtr(param)
            Tools.PostMessage(op, m, msgOP, IntPtr.Zero)
            addLog("sent message to OP")
            Return True
        Else
            addLog("in sendMsgToOP - op DID NOT exist - returning false")
            Return False
        End If
    End Function

    ' _ Start OP. _


    Public Sub startOP()
        addLog("in startprojection")
        Dim useDriverInt, hideOtherWindows As Integer
        Dim textToSecureSsl As String = "1234"
        Dim removeWallpaperInt As Integer
        Dim pr As String

        Select Case projectFS
            Case PRFS_NONE
                ' Window handle in decimal, "1921;1" for a monitor, or "-1" for the full screen.
                pr = pointedWindowHwnd.ToString()
            Case PRFS_MONITOR
                pr = monX & ";" & monY
            Case PRFS_PRIMARY, PRFS_FULL
                pr = "-1"
        End Select

        ' Inverted: 0 when useDriver is on.
        useDriverInt = IIf(Preferences.useDriver, 0, 1)
        ' The wallpaper flag applies only to monitor and desktop modes.
        removeWallpaperInt = IIf(Preferences.removeWallPaper And (projectFS <> PRFS_NONE), 1, 0)
        driverIsBeingUsed = True
        hideOtherWindows = IIf(Preferences.hideOtherWindows, 1, 0)


        ' One argument of 13 ';'-separated fields read by position. Adding or moving a field
        ' shifts every field after it. Shell returns without waiting.
        Shell(baseDir & "op4.exe " & _
              Preferences.roomID & ";" & _
              myHwnd.ToString() & ";" & _
              SCHWND.ToString() & ";" & _
              hideOtherWindows & ";" & _
              projectingRegion() & ";" & _
              useDriverInt & ";" & _
              "1" & ";" & _
              removeWallpaperInt & ";" & _
              Preferences.listeningPort & ";" & _
              Preferences.securityPort & ";" & _
              textToSecureSsl & ";" & _
              projectFS & ";" & _
              pr, AppWinStyle.NormalFocus, False, -1)

        addLog("Projector : Trying security port : " & Preferences.securityPort)
    End Sub

    Public Function projectingRegion() As Integer
        ' 1 when the projection targets the drafting form (a region or monitor), 0 for a window.
        Return IIf(pointedWindowHwnd.Equals(myDraftingContourForm.Handle), 1, 0)
    End Function

    ' _ Restart the projection. This will occur when the window projected is
    '     resized or moved. _

    Public Sub restartProjection(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        addLog("Restarting projection.")
        If (Preferences.useInternalProjector) Then
            FlashModule.sendNotification(ProjectorNotification.PROJECTED_AREA_TITLE)
        Else
            setNotification(True, projectedAreaTitle, NT_SHOWING)
        End If

        FlashModule.red5ReprojectingWindow_Resume()

        Dim message As Long, params As Long
        Select Case projectFS
            Case PRFS_NONE
                ' Message 1029 for a window, 1036 for a region.
                params = pointedWindowHwnd.ToInt32()
                Dim xInfo As Integer = 5
                If projectingRegion Then
                    xInfo = 12
                End If
                message = WM_USER + xInfo
            Case PRFS_MONITOR
                ' Monitor point (1921, 1) packs to 125894657.
                params = monX * 65536 + monY
                message = 1030
            Case PRFS_PRIMARY, PRFS_FULL
                ' Full screen sends 3 with message 1031.
                params = projectFS
                message = 1031
        End Select

        '_ Push the region, so the op4.exe can remove hidden windows.	_

        If (Preferences.removeWallPaper And (projectFS <> PRFS_NONE)) Then
            ' The sign carries the wallpaper flag: 3 becomes -3.
            params = -params
        End If

        addLog("calling sendMsgToOP")
        driverIsBeingUsed = True
        Dim workedOK As Boolean = sendMsgToOP(message, params)
        ' If the tray window is missing, a new process starts with the full argument list instead.
        If Not workedOK Then 'OP needs to be started 
            startOP()
        End If
    End Sub

    ' _ Stop the the projection if the stop projection button is clicked. _

    Public Sub onStopProjectionClicked()
        If Not (anotherPresenterProjected) Then 'Don't overwrite his message with ours.
            If (Preferences.useInternalProjector) Then
                FlashModule.sendNotification(ProjectorNotification.STOPPING)
            Else
                setNotification(True, "Stopping...", NT_NOTIFYING)
            End If
        End If

        ' As in testAnotherOP, projecting is True while stopProjection runs.
        projecting = True

        '_ Close the projection. _

        stopProjection()
    End Sub

    ' _ Close the projection. _

    Public Sub closeOP(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        sendMsgToOP(WM_CLOSE, 0)
    End Sub

    ' _ If the close message cannot be sent to OP, stop the projection. _

    Public Sub tryToStopProjection(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        ' Falls back to stopProjection only when no tray window for this room exists.
        If Not sendMsgToOP(WM_CLOSE, 0) Then
            addLog("closing op: send message to OP did not work.")
            stopProjection()
        End If
    End Sub

    Public Sub anotherPresenterProjecting()
        anotherPresenterProjected = True
        stopProjection()
    End Sub

    ' _ Stopping the projection. _

    Public Sub stopProjectionTemporarily()
        If (Preferences.useInternalProjector) Then
            FlashModule.sendNotification(ProjectorNotification.CLEAR)
        Else
            setNotification(False, "", NT_NOTIFYING)
        End If
        FlashModule.red5ReprojectingWindow_Pause()
        ' The notification is cleared and the stream paused first; restartProjection resumes it
        ' and shows the title again after 1500 ms.
        callLater(AddressOf restartProjection, 1500)

    End Sub

    ' _ OP has started the projection.
    ' _ Set focus to the currently projected window. _

    Public Sub projectionStarted()
        '_ Projection has started.	_
        Console.WriteLine("msg from VNC: Projection has started!!")
        screenSaver(False)

        ' Focus is given only in window mode; in other modes the handle is the drafting form.
        If (projectFS = PRFS_NONE) Then
            setProjectedWindowFocus(pointedWindowHwnd)
        End If

        myProjectingContourForm.resetPen(CONTOUR_PROJECTING)
        myProjectingContourForm.draw()
        myProjectingContourForm.draw()

        If (Preferences.useInternalProjector) Then
            FlashModule.sendNotification(ProjectorNotification.PROJECTED_AREA_TITLE)
        Else
            setNotification(True, projectedAreaTitle, NT_SHOWING)
        End If

        Tools.showPenButton(True)


        Tools.addLog("After received WM_USER+5 projecting = " & projecting)


        If (Preferences.minimizeConference) Then
            addLog("SHOULD BE MINIMIZING SC3")
        End If

        ' Set last, after the contour and notification are updated.
        projecting = True
    End Sub
    Public Sub showMonitorIDForm(ByRef info As MonitorInfo)
        Dim mid As New MonitorID()
        mid.screen = info.monitor
        mid.id = info.id
        mid.StartPosition = FormStartPosition.Manual
        Dim x As Integer
        Dim y As Integer
        ' Centres the form on its monitor. A 1920-wide monitor at X 1920 with a 300-wide form
        ' gives x 810 and a location of 2730.
        x = CInt((info.monitor.Bounds.Width - mid.Width) / 2)
        y = CInt((info.monitor.Bounds.Height - mid.Height) / 2)
        mid.Location = New Drawing.Point(info.monitor.Bounds.X + x, info.monitor.Bounds.Y + y)
        mid.Show()
        arrMonIDs.Add(mid)
    End Sub
    Public Sub closeMonitorIDForms(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        Console.WriteLine("Closing forms")
        For Each f As MonitorID In arrMonIDs
            f.Close()
        Next
        arrMonIDs.Clear()
    End Sub

    Public Sub updateProjectorLocation()
        ' Notifies only when the position changed. The new position is then stored, so a repeat
        ' call with the same position sends nothing.
        If (Preferences.ProjectorX <> form1.Left) Or (Preferences.ProjectorY <> form1.Top) Then
            FlashModule.setProjectorLocation(form1.Left, form1.Top)
            Preferences.ProjectorX = form1.Left
            Preferences.ProjectorY = form1.Top
        End If
    End Sub


End Module
