' Runs the main window of a screen projector and snapshot tool. On load it reads the room
' connection fields from the command line, creates the helper forms and resets the shared state
' kept in Tools and ProjectionTools, then loads the Flash communicator. Operator buttons start
' projecting a pointed window, a region, a monitor or a listed application, and attendee buttons
' capture a region, the full screen or a pointed window. The embedded Flash control drives the
' same actions through XML calls dispatched in projectorCommunicator_FlashCall. Closing is routed
' through projectorClosing, which may cancel a close and retry it later through CallLater.
Imports System.Drawing.Imaging
Imports System.Threading
Partial Public Class MainForm
    ''' <summary>
    ''' Application.Run blocks until the form closes, and the single-threaded apartment attribute is
    ''' what ActiveX controls such as the embedded Flash communicator need.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New MainForm())
    End Sub
    Public onScreen As Boolean = False
    Private ending As Boolean = False
    ''' <summary>
    ''' These connection fields stay empty strings unless Form1_Load finds at least six
    ''' "~!"-separated parts in the first command-line argument.
    ''' </summary>
    Public userNo As String = ""
    Public roomID As String = ""
    Public vs As String = ""
    Public vsRtmp As String = ""
    Public vsPort As String = ""
    ''' <summary>
    ''' Holds the window-enumeration callback delegate in a field, so a reference to it is kept
    ''' while the native enumeration calls back into addWindowToList.
    ''' </summary>
    Private f As System.Delegate

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' captureRegionButton_Click has no Handles clause, so this is its only wiring; adding it
        ' again elsewhere would run the capture twice per click.
        AddHandler captureRegionButton.Click, AddressOf captureRegionButton_Click
    End Sub

    '''''''''''''''''''''''''
    '   ON STARTUP:
    '''''''''''''''''''''''''
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set first: a failed start closes the form, and projectorClosing reads form1.
        Tools.form1 = Me
        Tools.addLog("--                                          --")
        Tools.addLog("***********************  NEW SESSION *********")

        ' Element 0 of GetCommandLineArgs is the program path, so the connection string is element
        ' 1, or an empty string when no argument was passed.
        Dim params As String() = Environment.GetCommandLineArgs()
        Dim cnx As String = If(params.Length > 1, params(1), "")
        ' Part 0 is ignored. For example "x~!12~!rt~!v~!1935~!r9" splits into six parts, giving
        ' userNo "12", vsRtmp "rt", vs "v", vsPort "1935" and roomID "r9"; with fewer than six
        ' parts the error branch runs.
        Dim t() As String = Split(cnx, "~!")
        If t.Length > 5 Then
            userNo = t(1)
            vsRtmp = t(2)
            vs = t(3)
            vsPort = t(4)
            roomID = t(5)
            Tools.addLog("userNo = " & userNo & " - vsRTMP = " & vsRtmp & " - vs = " & vs & " - vsPort = " & vsPort & " - roomID = " & roomID)
        Else
            Tools.addLog("Could not connect to live room at start.")
            MsgBox("Could not connnect to live room. Please launch the Projector from within the room.", MsgBoxStyle.Critical, "Error")

            ' closeAll resets projection state and requests Close, but execution still continues
            ' through the setup below.
            Me.closeAll()
        End If
        ProjectionTools.checkNoOtherProjectorRunning()
        Tools.myProjectingContourForm = New ContourForm
        Tools.myDraftingContourForm = New ContourForm
        Tools.myDrawingForm = New DrawingForm

        ' Reading Handle forces the window handle to exist; Tools keeps it alongside the desktop
        ' handle for its native window calls.
        Tools.myHwnd = Me.Handle
        Tools.desktopHwnd = Tools.GetEntireDesktopHwnd()
        Tools.myRegionSelector = New RegionSelector
        ' init runs right after construction, before any capture button can pass startSelection as
        ' a handler.
        Tools.myRegionSelector.init()
        Tools.createVersionText()
        ' These ProjectionTools flags are shared, so each session starts from a known state: not
        ' logged in, not ending, not projecting, mouse up.
        ProjectionTools.loggedin = False
        ProjectionTools.endIt = False
        ProjectionTools.removeLabel = False
        ProjectionTools.projecting = False
        ProjectionTools.mouseIsDown = False
        ' baseDir is concatenated directly, so it must already end with a path separator for the
        ' cursor file to be found.
        Dim cursorPath As String = Tools.baseDir & "graphics\mWand.ico"
        ProjectionTools.hCursor = Tools.LoadCursorFromFile(cursorPath)
        stopProjectionButton.Visible = False

        ProjectionTools.monitors = EnumerateMonitors()   ' don't call Screen.AllScreen since it causes a crash when using 2 monitor cards

        'Moving flash closer to load screen wouldn't prevent the freeze
        FlashModule.loadFlash()
        ' In testing mode the form is enlarged so the otherwise hidden Flash communicator is
        ' visible.
        If Tools.TESTING Then
            Me.Width = 640
            Me.Height = 496
            projectorCommunicator.Visible = True
        End If
        'attempt to connect to room again in case the room connection was lost at startup or in case netman doesn't work
        Tools.CallLater(AddressOf checkRoomConnection, 10000)
    End Sub

    ''' <summary>
    ''' Runs once, ten seconds after load. It gives up and closes only if Preferences.roomID is
    ''' still 0 by then. The optional sender and e parameters let it match the handler shape
    ''' CallLater takes.
    ''' </summary>
    Private Sub checkRoomConnection(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        If Preferences.roomID = 0 Then
            Tools.addLog("Could not connect to live room.")
            MsgBox("* Could not connnect to live room. Please launch the Projector from within the room.", MsgBoxStyle.Critical, "Error")
            ProjectionTools.stopProjection()

            Me.closeAll()
        End If
    End Sub
    ''''''''''''''''''''''''''''''''''''
    '   "SENDS RECIEVES" MS MESSAGES
    ''''''''''''''''''''''''''''''''''''
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Tools sees every message first and receives it ByRef, so it can act on or change it
        ' before the default form processing runs.
        Tools.MyWndProc(m)
        MyBase.WndProc(m)
    End Sub
#Region "SET CONNECTED STATE"
    ''' <summary>
    ''' Operators get the four projection buttons and start the window search, and every user gets
    ''' the tabs enabled. testAnotherOP runs at most once per process because Tools.firstTime is
    ''' cleared right after it. Attendees project after a two-second delay.
    ''' </summary>
    Public Sub setConnectedState(ByVal connected As Boolean)
        Tools.addLog("in setConnectedState true")

        If Preferences.isOperator Then
            projectWand.Visible = True
            projectFullScreenButton.Visible = True
            projectRegionButton.Visible = True
            projectFromListButton.Visible = True
            Tools.beginFindingSCHWND()
        End If
        TabControl1.Enabled = True
        Tools.addLog("in setConnectedState b4 trying testAnotherOP")
        If Tools.firstTime Then
            ProjectionTools.testAnotherOP()
            Tools.firstTime = False
        End If
        If Not Preferences.isOperator Then
            Tools.CallLater(AddressOf ProjectionTools.attendeeProject, 2000) ' because isConnected is set to true in infoLoad too soon

        End If


    End Sub
#End Region

#Region "CLOSE AND HIDE"
    ''' <summary>
    ''' Takes the (sender, e) shape so it can also be a CallLater or menu callback. Projection state
    ''' is reset before Close, so projectorClosing already sees it cleared.
    ''' </summary>
    Public Sub closeAll(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        ProjectionTools.resetAfterProjectionStopped(Nothing, Nothing)
        Me.Close()
    End Sub

    Public Sub setShowState(ByVal doShow As Boolean)
        If doShow Then
            Me.Show()
        Else
            Me.Hide()
        End If
    End Sub

#End Region

    'OPERATOR PROJECTION BUTTONS
#Region "OPERATOR PROJECTION BUTTONS"

    'for stop projection
    Private Sub stopProjectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stopProjectionButton.Click
        ProjectionTools.onStopProjectionClicked()
    End Sub


    'for choosing window
    Private Sub projectWand_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles projectWand.MouseDown
        ' The wand registers projectPointedWindow as the selected-window handler before pointing
        ' starts; captureWand registers capturePointedWindow on the same event, so the most recent
        ' wand press decides what happens to the picked window.
        ProjectionTools.loggedin = True
        PrEvents.designSelectedWindowReadyHandler(New PrEvents.SelectedWindowReadyEventHandler(AddressOf ProjectionTools.projectPointedWindow))
        Tools.onWandMouseDown()

    End Sub

    Public Sub penButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles penButton.Click

        Tools.myProjectingContourForm.penButton_clicked()
    End Sub
    'below code only if need a special button to clear drawing
    Private Sub clearDrawingButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Tools.myDrawingForm.clear()
    End Sub


    'for choosing region
    Private Sub projectRegionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles projectRegionButton.Click
        showRegionForm()
    End Sub
    ''' <summary>
    ''' The region form is created once and reused. Its bounds are reloaded from Preferences on
    ''' every show, so values pushed by updateRegionSettings take effect the next time it appears.
    ''' </summary>
    Private Sub showRegionForm()
        If Tools.frmRegion Is Nothing Then
            Tools.frmRegion = New RegionForm
        End If

        Dim loc As New Drawing.Point(Preferences.RegionX, Preferences.RegionY)
        Tools.frmRegion.Location = loc
        Dim size As New Size(Preferences.RegionWidth, Preferences.RegionHeight)
        Tools.frmRegion.Size = size
        Tools.frmRegion.Show()
    End Sub
#End Region
    ' ATTENDEE (SNAPSHOT) BUTTONS
#Region "ATTENDEE (SNAPSHOT) BUTTONS"
    'for screenshot
    Private Sub captureRegionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The capture is shown for a drag selection, and the selected rectangle is then cropped.
        Me.Hide()
        ' Two steps are chained: the captured screen goes to startSelection for dragging, and the
        ' selected region then goes to doCrop.
        PrEvents.designCaptureScreenReadyHandler(New PrEvents.CaptureScreenReadyEventHandler(AddressOf Tools.myRegionSelector.startSelection))
        PrEvents.designCaptureRegionReadyHandler(New PrEvents.CaptureRegionReadyEventHandler(AddressOf CaptureTools.doCrop))
        ' The form was hidden so it would not appear in the capture; on failure it is shown again
        ' before the error appears.
        If Not CaptureTools.beginCaptureScreen() Then
            Me.Show()
            Tools.displayError(SnapshotError.ERROR_TYPE, SnapshotError.UNKNOWN)
        End If
    End Sub
    Private Sub captureFullScreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles captureFullScreen.Click
        Me.Hide()
        ' The full-screen capture goes straight to the image preview, with no region-selection
        ' step.
        PrEvents.designCaptureScreenReadyHandler(New PrEvents.CaptureScreenReadyEventHandler(AddressOf CaptureTools.imagePreviewShow))
        If Not CaptureTools.beginCaptureScreen() Then
            Me.Show()
            Tools.displayError(SnapshotError.ERROR_TYPE, SnapshotError.UNKNOWN)
        End If
    End Sub
    Private Sub captureWand_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles captureWand.MouseDown

        ' Replaces any projection handler left by projectWand, so the window picked next is
        ' captured instead of projected.
        PrEvents.designSelectedWindowReadyHandler(New PrEvents.SelectedWindowReadyEventHandler(AddressOf CaptureTools.capturePointedWindow))
        Tools.onWandMouseDown()

    End Sub

    Private Sub thumbnail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles thumbnail.Click
        Me.zoomThumbnail()
    End Sub
    ''' <summary>
    ''' A new preview form is created on each click and shows whatever CaptureTools.bmp holds at
    ''' that moment.
    ''' </summary>
    Private Sub zoomThumbnail()
        Dim imagePreview As New ImagePreviewForm
        imagePreview.showImage(CaptureTools.bmp)

    End Sub
    Public Sub uploadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uploadButton.Click
        ' An upload starts only when a file name is entered and no upload is in progress.
        ' uploadingAvailable is cleared before the upload starts, so repeated clicks are ignored
        ' until other code sets it back to True.
        If ((captureFilename.Text <> "") And CaptureTools.uploadingAvailable) Then
            CaptureTools.setUploadProps("uploading...", Color.White)
            CaptureTools.uploadingAvailable = False
            CaptureTools.uploadBmpToServer()
        End If
    End Sub
#End Region
    Private Sub settingsCaptButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles settingsCaptButton.Click
        ' The capture settings form is created on first use and brought forward on later clicks.
        If Tools.mySettingsCapt Is Nothing Then
            Tools.mySettingsCapt = New SettingsCapt
        End If
        Tools.bringUp(Tools.mySettingsCapt)
    End Sub

#Region "PROJECT ON MONITOR BUTTON"
    'for project on monitor
    Private Sub projectFullScreenButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles projectFullScreenButton.Click
        PopulateMonitorList()
    End Sub
    ''' <summary>
    ''' Monitor labels and their close timer left from an earlier call are torn down first. With
    ''' more than one monitor a menu is shown under the button; otherwise projectMonitor gets
    ''' Nothing, the same value the Flash "projectMonitor" call passes for -1.
    ''' </summary>
    Private Sub PopulateMonitorList()
        Me.MonitorMenu.MenuItems.Clear()

        If (Not IsNothing(ProjectionTools.arrMonIDs)) Then
            System.Console.WriteLine("arrMonIDS exists")
            If Not IsNothing(ProjectionTools.timerMon) Then
                System.Console.WriteLine("Stopping timer manually")
                ProjectionTools.timerMon.Stop()
                ProjectionTools.timerMon = Nothing
            End If
            System.Console.WriteLine("Manually closing forms")
            ProjectionTools.closeMonitorIDForms(Nothing, Nothing)
        End If

        ProjectionTools.arrMonIDs.Clear()
        If ProjectionTools.monitors.Length > 1 Then

            addMonitors(ProjectionTools.monitors)
            MonitorMenu.Show(Me.projectFullScreenButton, New Drawing.Point(0, Me.projectFullScreenButton.Height))

        Else
            ProjectionTools.projectMonitor(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Accepted screens are numbered from 1 in the order Screen.AllScreens returns them. Null
    ''' entries are skipped, and so are names where "DISPLAYV1" is found after the first character.
    ''' A skipped screen does not use up a number, so for example DISPLAY1 and DISPLAY2 become 1 and
    ''' 2.
    ''' </summary>
    Private Function EnumerateMonitors()
        Dim monitorList As New ArrayList  'vs(3) collection
        Dim i As Integer = 1
        For Each m As Screen In Screen.AllScreens   ' we can have m as nothing so tests are needed
            If (Not m Is Nothing) AndAlso m.DeviceName.IndexOf("DISPLAYV1") <= 0 Then      ' DISPLAYV1 is a Win NT convention
                Dim monitorInfo As New MonitorInfo(m, i)
                i += 1
                monitorList.Add(monitorInfo)
            End If
        Next
        ' The ArrayList is converted to a typed MonitorInfo array, which the Flash
        ' "projectMonitor" call indexes with number minus one.
        Return monitorList.ToArray(GetType(MonitorInfo))
    End Function

    ''' <summary>
    ''' Each menu item is bound to the onClick of its own MonitorInfo. With exactly two monitors an
    ''' extra item built from MonitorInfo(Nothing, -1) is added, and then the numbered labels are
    ''' shown on each screen.
    ''' </summary>
    Private Sub addMonitors(ByVal monitors As MonitorInfo())
        For Each monitor As MonitorInfo In monitors
            Me.MonitorMenu.MenuItems.Add(monitor.ToString(), AddressOf monitor.onClick)
        Next

        'add a None Item
        If monitors.Length = 2 Then
            Dim monitorInfo As New MonitorInfo(Nothing, -1)
            Me.MonitorMenu.MenuItems.Add(monitorInfo.ToString(), AddressOf monitorInfo.onClick)

        End If
        showMonitorIDForms(monitors)
    End Sub


    'for Pictures change on mouse events
    'for project region button
    Private Sub projectRegionButton_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles projectRegionButton.MouseHover
        ' Each of these hover and leave pairs swaps the button between the "1" image on hover and
        ' the "2" image when the pointer leaves.
        projectRegionButton.Image = Tools.region1Pic

    End Sub
    Private Sub projectRegionButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles projectRegionButton.MouseLeave
        projectRegionButton.Image = Tools.region2Pic

    End Sub
    'for project full screen button
    Private Sub projectFullScreenButton_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles projectFullScreenButton.MouseHover
        projectFullScreenButton.Image = Tools.fullscreen1Pic

    End Sub
    Private Sub projectFullScreenButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles projectFullScreenButton.MouseLeave
        projectFullScreenButton.Image = Tools.fullscreen2Pic

    End Sub
    'for project wand
    Private Sub projectWand_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles projectWand.MouseHover
        projectWand.Image = Tools.wand1Pic

    End Sub
    Private Sub projectWand_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles projectWand.MouseLeave
        projectWand.Image = Tools.wand2Pic

    End Sub
    Private Sub projectFromListButton_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles projectFromListButton.MouseHover
        projectFromListButton.Image = Tools.list1Pic

    End Sub
    Private Sub projectFromListButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles projectFromListButton.MouseLeave
        projectFromListButton.Image = Tools.list2Pic

    End Sub

    Private Sub captureRegionButton_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles captureRegionButton.MouseHover
        captureRegionButton.Image = Tools.region1Pic

    End Sub
    Private Sub captureRegionButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles captureRegionButton.MouseLeave
        captureRegionButton.Image = Tools.region2Pic

    End Sub
    'for capture full screen button
    Private Sub captureFullScreen_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles captureFullScreen.MouseHover
        captureFullScreen.Image = Tools.fullscreen1Pic

    End Sub
    Private Sub captureFullScreen_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles captureFullScreen.MouseLeave
        captureFullScreen.Image = Tools.fullscreen2Pic

    End Sub
    'for capture wand
    Private Sub captureWand_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles captureWand.MouseHover
        captureWand.Image = Tools.wand1Pic

    End Sub
    Private Sub captureWand_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles captureWand.MouseLeave
        captureWand.Image = Tools.wand2Pic

    End Sub

    ' for links to Tabs help
    Private Sub projectorHelpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles projectorHelpButton.Click
        Tools.openBrowserAt("http://support.dalrafen.com/index.php?_m=knowledgebase&_a=view&parentcategoryid=14&pcid=1&nav=0,1> &_a=view&parentcategoryid=14&pcid=1&nav=0,1")
    End Sub
    Private Sub captureHelpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles captureHelpButton.Click
        Tools.openBrowserAt("http://support.dalrafen.com/index.php?_m=knowledgebase&_a=view&parentcategoryid=15&pcid=1&nav=0,1> &_a=view&parentcategoryid=15&pcid=1&nav=0,1")
    End Sub
#End Region
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Selecting tab 0 gives a form 130 pixels high with a 97-pixel tab control; any other tab
        ' gives 168 and 135. The 33-pixel difference leaves room for the form chrome.
        Dim h = IIf(TabControl1.SelectedIndex = 0, 130, 168)
        Me.TabControl1.Height = h - 33
        Me.Height = h
    End Sub

    ''' <summary>
    ''' When alreadyNotified is False the close is cancelled: the projector location is saved if
    ''' needed, the room is notified, and closeMe retries after 500 ms. The retry reaches the Else
    ''' branch only if alreadyNotified has become True by then. There, while projecting and not
    ''' ending, the close is cancelled again; with the external projector the user is asked, and a
    ''' No clears alreadyNotified so the next close notifies again.
    ''' </summary>
    Private Sub projectorClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'avoid closing if pp closes projector in js after connection failed or not an op
        If Not FlashModule.alreadyNotified Then
            If Not Preferences.useInternalProjector Then
                ProjectionTools.updateProjectorLocation()
            End If
            e.Cancel = True
            'avoid going within closing function when clicking on projector icon and choose "close"
            FlashModule.onProjectorClosing()
            Tools.CallLater(AddressOf closeMe, 500)
        Else
            If ProjectionTools.projecting And Not ProjectionTools.endIt Then
                e.Cancel = True
                If Not Preferences.useInternalProjector Then
                    If MsgBox("You are currently projecting. Are you sure you wish to close the Projector?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        Tools.prepareToEnd()
                    Else
                        FlashModule.alreadyNotified = False
                    End If
                End If
            End If
        End If
        'restart aero composition
        If Not e.Cancel AndAlso Preferences.disableAero Then
            Try
                Tools.DwmEnableComposition(True)
            Catch ex As Exception
                Tools.addLog("Could not re-enable Aero.  This is only supported on Windows Vista, and Windows 7.")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Switches between the larger testing layout with the Flash communicator visible and the
    ''' compact normal layout.
    ''' </summary>
    Public Sub enableDebug()
        If Tools.TESTING Then
            Me.Width = 576
            Me.Height = 368
            projectorCommunicator.Visible = True
        Else
            Me.Width = 284
            Me.Height = 120
            projectorCommunicator.Visible = False
        End If
    End Sub

    Private Sub projectFromListButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles projectFromListButton.Click
        PopulateApplicationList()
    End Sub

    ''' <summary>
    ''' The menu is rebuilt from scratch. EnumDesktopWindows calls addWindowToList once per
    ''' top-level window before returning, so the menu is complete when it is shown under the
    ''' button.
    ''' </summary>
    Private Sub PopulateApplicationList()
        Me.ApplicationMenu.MenuItems.Clear()

        f = New Tools.EnumDelegate(AddressOf Me.addWindowToList)
        Tools.ShowOnlyVisibleWindowsInList = Preferences.ShowOnlyVisibleWindowsInList
        Tools.EnumDesktopWindows(IntPtr.Zero, f, Nothing)

        ApplicationMenu.Show(Me.projectFromListButton, New Drawing.Point(0, Me.projectFromListButton.Height))
    End Sub

    ''' <summary>
    ''' A window is listed only if its style has both the visible and caption bits and, when only
    ''' visible windows are wanted, it is not minimized. Its title is read into a 255-character
    ''' space buffer and trimmed; titles of one character, and titles containing the room name, are
    ''' skipped. Returning True keeps the enumeration going.
    ''' </summary>
    Public Function addWindowToList(ByVal hwnd As IntPtr, ByVal lParam As IntPtr) As Boolean
        Dim wnd_style As Long
        Dim wnd_name As String

        wnd_style = Tools.GetWindowLong(hwnd, Tools.GWL_STYLE)

        If (wnd_style And Tools.WS_VISIBLE) <> 0 AndAlso (wnd_style And Tools.WS_CAPTION) <> 0 Then
            If Not (Tools.ShowOnlyVisibleWindowsInList And Tools.IsIconic(hwnd)) Then
                wnd_name = Space$(255)
                Tools.GetWindowText(hwnd, wnd_name, 255)
                wnd_name = Trim$(wnd_name)
                If wnd_name.Length > 1 And wnd_name.IndexOf(Preferences.roomName) = -1 Then

                    ' Each listed window gets its own AppInfo, whose onClick is bound to the menu
                    ' item so the click knows which handle to project.
                    Dim appInfo As New AppInfo(hwnd, wnd_name)

                    Me.ApplicationMenu.MenuItems.Add(wnd_name, AddressOf appInfo.onClick)
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Every call shows a label on each monitor and restarts a single five-second close timer. The
    ''' timer is stored so PopulateMonitorList can stop it and close the labels early.
    ''' </summary>
    Private Sub showMonitorIDForms(ByVal monitors As MonitorInfo())
        For Each m As MonitorInfo In monitors
            ProjectionTools.showMonitorIDForm(m)
        Next
        ' Labels from an earlier call close with these, not before them.
        If Not IsNothing(ProjectionTools.timerMon) Then ProjectionTools.timerMon.Stop()
        ProjectionTools.timerMon = Tools.CallLater(AddressOf ProjectionTools.closeMonitorIDForms, 5000)
    End Sub

    'get Applications List for op console
    Private Sub getApplications()
        ' A fresh list is built on each call. The enumeration fills it synchronously through
        ' enumApplications, so sendApplications sends the complete list.
        Tools.applications = New ArrayList
        Dim f As System.Delegate = New Tools.EnumDelegate(AddressOf enumApplications)
        Tools.ShowOnlyVisibleWindowsInList = Preferences.ShowOnlyVisibleWindowsInList
        Tools.EnumDesktopWindows(IntPtr.Zero, f, Nothing)
        FlashModule.sendApplications()
    End Sub
    'same as addWindowToList but instead of adding it to the menu, add it to the applications array's send it within the room
    Private Function enumApplications(ByVal hwnd As IntPtr, ByVal lParam As IntPtr) As Boolean
        ' The Nothing check makes the callback do nothing if the list has not been created.
        If Not Tools.applications Is Nothing Then
            Dim wnd_style As Long
            Dim wnd_name As String
            Dim height As Integer
            Dim width As Integer
            Dim wp As Tools.WINDOWPLACEMENT

            wnd_style = Tools.GetWindowLong(hwnd, Tools.GWL_STYLE)

            If (wnd_style And Tools.WS_VISIBLE) <> 0 AndAlso (wnd_style And Tools.WS_CAPTION) <> 0 Then
                If Not (Preferences.ShowOnlyVisibleWindowsInList And Tools.IsIconic(hwnd)) Then
                    ' WINDOWPLACEMENT must carry its own size in length before GetWindowPlacement
                    ' is called, as the Win32 API requires.
                    wp.length = Runtime.InteropServices.Marshal.SizeOf(wp)
                    Tools.GetWindowPlacement(hwnd, wp)
                    ' The size comes from the normal (restored) position, so a minimized window is
                    ' measured by its restored size.
                    width = wp.normalPosition.right - wp.normalPosition.left
                    height = wp.normalPosition.bottom - wp.normalPosition.top

                    wnd_name = Space$(255)
                    Tools.GetWindowText(hwnd, wnd_name, 255)
                    wnd_name = Trim$(wnd_name)
                    ' Keeps titles longer than one character on windows larger than 5000 square
                    ' pixels that do not contain "Web Conference"; for example 100 by 50 (5000) is
                    ' dropped and 101 by 50 (5050) is kept.
                    If wnd_name.Length > 1 And (width * height > 5000) And wnd_name.IndexOf("Web Conference") = -1 Then

                        Dim appInfo As New AppInfo(hwnd, wnd_name)
                        Tools.applications.Add(appInfo)
                    End If
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Records the handle as the pointed window. A minimized window is restored first, with a
    ''' notice, and projected four seconds later through the helper; any other window is projected
    ''' immediately. It is brought to the foreground right away in both cases.
    ''' </summary>
    Public Sub projectFromList(ByVal hwnd As IntPtr)   'called moderator's project app button in html    
        ProjectionTools.pointedWindowHwnd = hwnd
        If Tools.IsIconic(hwnd) Then
            If Preferences.useInternalProjector Then        'this last condition should become useless in 4.1
                FlashModule.sendNotification(ProjectorNotification.SHOWING_WINDOW)
            Else
                Tools.setNotification(True, "Showing window...", Tools.NT_NOTIFYING)
            End If
            Tools.ShowWindow(hwnd, Tools.SW_RESTORE)  'restores window if minimized
            Tools.CallLater(AddressOf ProjectionTools.projectPointedWindow_helper, 4000)
        Else
            ProjectionTools.projectPointedWindow(True)    'called instead by flash when needs to cancel zoom (if sw_normal breaks video)
        End If
        Tools.SetForegroundWindow(hwnd)

    End Sub
    ''' <summary>
    ''' When the monitor menu is disposed, every monitor label still held in arrMonIDs is closed
    ''' with it.
    ''' </summary>
    Private Sub MonitorMenu_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MonitorMenu.Disposed
        For Each monID As MonitorID In ProjectionTools.arrMonIDs
            monID.Close()
        Next
    End Sub
    'called by flash when opened or other event occured by flash like other op projecting and ops have to hide(for all ops) or show(for normal ops) the projector window when a presenter is projecting
#Region "FLASH FUNCTION CALLER"
    ''' <summary>
    ''' The Flash request is an XML invoke element whose name attribute selects the action;
    ''' arguments are the child nodes of its first child. Names not listed in the Select Case are
    ''' ignored.
    ''' </summary>
    Private Sub projectorCommunicator_FlashCall(ByVal sender As Object, ByVal e As AxShockwaveFlashObjects._IShockwaveFlashEvents_FlashCallEvent) Handles projectorCommunicator.FlashCall
        Dim request As New Xml.XmlDocument
        request.LoadXml(e.request)
        Dim invoke As Xml.XmlNode = request.FirstChild
        Dim functionName As String = invoke.Attributes.GetNamedItem("name").Value
        Select Case functionName
            Case "showYourself"
                FlashModule.showYourself()

            Case "sendRoomSettings"
                Dim args As Xml.XmlNode = invoke.FirstChild
                FlashModule.sendRoomSettings(args)


            Case "sendProjectionSettings"
                Dim args As Xml.XmlNode = invoke.FirstChild
                FlashModule.sendProjectionSettings(args)

            Case "sendDrawingSettings"
                Dim args As Xml.XmlNode = invoke.FirstChild
                FlashModule.sendDrawingSettings(args)
            Case "endRoom"
                FlashModule.endRoom()

            Case "displayMonitorLabels"
                showMonitorIDForms(ProjectionTools.monitors)

            Case "projectMonitor"
                Dim args As Xml.XmlNode = invoke.FirstChild
                ' Flash sends the 1-based number from EnumerateMonitors; for example "2" selects
                ' monitors(1). The value -1 projects with Nothing instead.
                Dim monitorNo As Integer = Integer.Parse(args.ChildNodes(0).InnerText)
                If monitorNo <> -1 Then
                    monitorNo -= 1

                    ProjectionTools.projectMonitor(ProjectionTools.monitors(monitorNo).monitor)
                Else
                    ProjectionTools.projectMonitor(Nothing)
                End If

            Case "projectFullScreen"
                PopulateMonitorList()

            Case "projectRegion"
                ' The region arrives as four child values that updateRegionSettings stores before
                ' showRegionForm reads them.
                Dim region As Xml.XmlNode = invoke.FirstChild
                updateRegionSettings(region)
                showRegionForm()

            Case "getApplications"
                getApplications()

            Case "projectApplication"
                ' The handle arrives as decimal text and is wrapped in an IntPtr for
                ' projectFromList.
                Dim windowHandle As Integer = Integer.Parse(invoke.FirstChild.ChildNodes(0).InnerText)
                projectFromList(New IntPtr(windowHandle))

            Case "stopProjection"    'mon event
                ' Projection stops in every case, but the notice is given only when the stopper's
                ' number differs from this user's.
                Dim stopperNo As Integer = Integer.Parse(invoke.FirstChild.ChildNodes(0).InnerText)
                Dim stopperName As String = invoke.FirstChild.ChildNodes(1).InnerText
                ProjectionTools.stopProjection()
                If stopperNo <> Preferences.userNo Then
                    If Preferences.useInternalProjector Then
                        FlashModule.sendNotification(ProjectorNotification.SOMEONE_STOPPED_PROJECTION)
                    Else
                        Tools.setNotification(True, stopperName & " has stopped your projection.", Tools.NT_SHOWING)
                    End If
                End If

            Case "projectionStarted"

                ProjectionTools.projectionStarted()

            Case "projectionInterrupted"
                Tools.addLog("Projection interrupted. Trying to reconnect...")

                If Preferences.useInternalProjector Then
                    FlashModule.sendNotification(ProjectorNotification.PROJECTION_INTERRUPTED)
                Else
                    Tools.setNotification(True, "Projection interrupted. reconnecting...", Tools.NT_CONNECTING)
                End If

            Case "connectionToOPFailed" 'on sending fail so when setError is defined (also now is sent at http.onstatus call) in NetManager.

                ' The operator side is sent SET_ERROR with 0 before the failure is reported and
                ' projection stops.
                ProjectionTools.sendMsgToOP(ProjectionTools.MESSAGE_CODES.SET_ERROR, 0)

                Tools.addLog("Projection failed.  Please retry.")
                If Preferences.useInternalProjector Then
                    Tools.displayError(ProjectorError.ERROR_TYPE, ProjectorError.OP_CONNECTION_FAILED)
                Else
                    Dim msg As String = "Projection failed.  Please retry."
                    MsgBox(msg, vbCritical, "Error")
                End If

                ProjectionTools.stopProjection()

            Case "anotherPresenterProjecting" 'enough to set another OP Projecting in broadcastevent since someone is already op flashless

                ProjectionTools.anotherPresenterProjecting()

            Case "startOP"
                ProjectionTools.startOP()

            Case "addLog"
                Dim msg As String = invoke.FirstChild.ChildNodes(0).InnerText
                Tools.addLog("** ISP: " & msg)

            Case "onFMSConnectionFailing"
                Tools.addLog(" CS Connection Failed!!!")
                MsgBox("Connection with server failed. Please click OK, check your Internet connection and restart the Projector.", MsgBoxStyle.Critical, "Error")

                ' A failed server connection ends the session after the user has seen the message.
                closeAll()

        End Select
    End Sub



    Private Sub projectionStoppedBySomeoneElse(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)

    End Sub

    ''' <summary>
    ''' Child order is X, Y, width, height. Integer.Parse throws on text that is not a number, and
    ''' in that case any values already assigned remain changed.
    ''' </summary>
    Private Sub updateRegionSettings(ByVal args As Xml.XmlNode)
        Preferences.RegionX = Integer.Parse(args.ChildNodes(0).InnerText)
        Preferences.RegionY = Integer.Parse(args.ChildNodes(1).InnerText)
        Preferences.RegionWidth = Integer.Parse(args.ChildNodes(2).InnerText)
        Preferences.RegionHeight = Integer.Parse(args.ChildNodes(3).InnerText)
    End Sub
#End Region

    'OS-level: from the system tray icon
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ' Close still passes through projectorClosing, so exiting from the tray can be deferred or
        ' cancelled there.
        ProjectionTools.stopProjection()
        Me.Close()
    End Sub

    ''' <summary>
    ''' This is the CallLater target for the deferred retry that projectorClosing schedules after
    ''' cancelling the first close.
    ''' </summary>
    Private Sub closeMe(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    Private Sub mnuStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStop.Click
        ' Stops the current projection from the tray menu while the application keeps running.
        ProjectionTools.stopProjection()

    End Sub

End Class
