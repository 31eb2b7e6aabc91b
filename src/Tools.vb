' Shared state and helpers for a screen-projection tool: the module holds the form references,
' window handles, Win32 and GDI declarations, and small utilities for logging, settings, files,
' timers and notifications. MyWndProc is the hub: messages posted by the screen-sharing engine as
' WM_USER + n are routed to ProjectionTools, FlashModule and the notification label, and mouse
' messages drive the window-picking wand. The wand runs as onWandMouseDown, then onWandMouseMove
' while dragging, then onWandMouseUp. Settings live in a Collection of name/value pairs that
' saveSettings writes to config.txt under baseDir. Forms such as form1 and myDraftingContourForm
' must be assigned before the helpers that touch them run, while addLog swallows the error if
' myLogForm is not yet set.
Imports System.IO
Module Tools
''' <summary>
''' One name/value pair held in the settings collection; saveSettings serialises each one as
''' name=value.
''' </summary>
Private Class Setting
    Public name As String
    Public value As String
End Class
    Public TESTING = False
    Public Const myVersion As String = "4301" 
    ''' <summary>
    ''' Shared form references: they start as Nothing, and methods below such as showPenButton,
    ''' onWandMouseDown and setNotification dereference them without checks.
    ''' </summary>
    Public myProjectingContourForm As ContourForm
    Public myDraftingContourForm As ContourForm
    Public myLogForm As LogForm

    Public myDrawingForm As DrawingForm
    Public myRegionSelector As RegionSelector
    Public frmRegion As RegionForm
    ''' <summary>
    ''' myHwnd and contourHwnd are the handles pointingAtMyself compares against, so the wand never
    ''' selects this program's own windows.
    ''' </summary>
    Public desktopHwnd As IntPtr
    Public myHwnd As IntPtr
    Public contourHwnd As IntPtr
    ''' <summary>
    ''' Set by checkIfWindowIsSC to the first matching window found during beginFindingSCHWND's
    ''' enumeration; it keeps its old value if no window matches.
    ''' </summary>
    Public SCHWND As IntPtr
    Public domainName As String
    Public Const HWND_TOPMOST As Integer = -1
    Public Const hWnd_NOTOPMOST As Integer = -2
    Private Const SWP_DRAWFRAME As Integer = &H20
    Public Const SWP_NOMOVE As Integer = &H2
    Public Const SWP_NOSIZE As Integer = &H1
    Public Const TOPMOST_FLAGS As Integer = SWP_NOMOVE Or SWP_NOSIZE
    Public Const WS_VISIBLE As Integer = &H10000000
    Public Const GWL_STYLE As Integer = -16
    Public Const WS_CAPTION As Integer = &HC00000
    Public Const DRAWING_MENU_HEIGHT As Integer = 28
    Public Const GWL_WNDPROC As Integer = -4
    Public Const WM_USER As Integer = &H400
    Public Const WM_CLOSE As Integer = &H10
    Private Const R2_MERGEPENNOT As Integer = 14
    Public Const GW_HWNDNEXT As Integer = 2
    Private Const NULLREGION As Integer = 1
    Public Const WM_MOUSEMOVE As Integer = &H200
    Public Const WM_LBUTTONDOWN As Integer = &H201
    Public Const WM_LBUTTONUP As Integer = &H202
    Public Const SND_ASYNC As Integer = &H1
    Public Const SND_FILENAME As Integer = &H20000
    Public Const SND_SYNC As Integer = &H0
    Public Const SND_NODEFAULT As Integer = &H2
    Public Const SND_LOOP As Integer = &H8
    Public Const SND_NOSTOP As Integer = &H10
    Public Const SND_NOWAIT As Integer = &H2000
    Private Const configFileName As String = "config.txt"
    Public Const NT_SHOWING As Integer = 0
    Public Const NT_NOTIFYING As Integer = 1
    Public Const NT_CONNECTING As Integer = 2
    ''' <summary>
    ''' Program data (graphics, config.txt, folders made by checkFolder) is read and written under
    ''' baseDir, while the log file goes under logDir; both end in a backslash so file names are
    ''' appended directly.
    ''' </summary>
    Public baseDir As String = Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles) + "\dalraFen\projector\"
    Public logDir As String = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + "\dalraFen\projector\"
    Public Const RDW_INVALIDATE As Integer = 1
    Public Const RDW_ERASE As Integer = 4
    Public Const RDW_ALLCHILDREN As Integer = &H80
    Public Const RDW_UPDATENOW As Integer = &H100
    Public Const RDW_ERASENOW As Integer = &H200
    Public Const RDW_FRAME As Integer = &H400

    Public Const TRANSPARENT As Integer = 1
    Public Const OPAQUE As Integer = 2
    Public Const OCR_NORMAL As Integer = &H7F00
    Public Const SW_RESTORE As Integer = 9
    Public Const SW_MINIMIZE As Integer = 6
    Public Const SW_SHOW As Integer = 5
    Public Const WM_MINIMIZE As Integer = &H20000000

    Public Const SRCCOPY As Integer = &HCC0020
    Public Const SRCAND As Integer = &H8800C6
    Public Const SRCINVERT As Integer = &H660046
    Public Const CAPS1 As Integer = 94
    Public Const C1_TRANSPARENT As Integer = 1
    Public Const CONTOUR_SELECTING As Integer = 0
    Public Const CONTOUR_PROJECTING As Integer = 1
    ''' <summary>
    ''' Images load when the module is first used. loadImage throws if a file cannot be read, and
    ''' in a module initializer that failure surfaces on the first access to any Tools member.
    ''' </summary>
    Public region2Pic As System.Drawing.Image = loadImage(baseDir + "graphics\selection2.ico")
    Public region1Pic As System.Drawing.Image = loadImage(baseDir + "graphics\selection1.ico")
    Public fullscreen2Pic As System.Drawing.Image = loadImage(baseDir + "graphics\fullscreen2.ico")
    Public fullscreen1Pic As System.Drawing.Image = loadImage(baseDir + "graphics\fullscreen1.ico")
    Public list2Pic As System.Drawing.Image = loadImage(baseDir + "graphics\list2.ico")
    Public list1Pic As System.Drawing.Image = loadImage(baseDir + "graphics\list1.ico")
    Public penPic As System.Drawing.Image = loadImage(baseDir + "graphics\pen.ico")
    Public noPenPic As System.Drawing.Image = loadImage(baseDir + "graphics\penoff.ico")
    Public wand2Pic As System.Drawing.Image = loadImage(baseDir + "graphics\mWand2.ico")
    Public wand1Pic As System.Drawing.Image = loadImage(baseDir + "graphics\mWand.ico")
    ''' <summary>
    ''' Keyed by setting name, which is what removeSetting passes to Remove; the Collection is
    ''' 1-based, as saveSettings' loop relies on.
    ''' </summary>
    Private settings As Collection = New Collection
    Private settingsLoaded As Boolean = False
    Public form1 As MainForm
    Public mySettingsCapt As SettingsCapt
    Public selectedRegion As ProjectionTools.RECT2
    Public applications As ArrayList
    Public drawingMode As Boolean = False
    ''' <summary>
    ''' -1 means the system screen-saver state has not been read yet; screenSaver replaces it with 0
    ''' or 1 on its first call and never reads it again.
    ''' </summary>
    Public originalScreenSaverState As Integer = -1
    ''' <summary>
    ''' Created lazily by projectedWindowModified and reused for every later resize, so only one
    ''' Tick handler is ever attached.
    ''' </summary>
    Public resizeTimer As Timer
    Public firstTime As Boolean = True
    Public versionText As String
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As System.IntPtr) As Boolean
    Public Declare Function ScreenToClient Lib "user32" (ByVal hWnd As System.IntPtr, ByVal lpPoint As POINT) As Boolean
    Public originalMouseCursor As New IntPtr(0)
    Public Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As System.IntPtr, ByVal lpdwProcessId As System.IntPtr) As Integer
    Public Declare Function AttachThreadInput Lib "user32" (ByVal idAttach As Integer, ByVal idAttachTo As Integer, ByVal fAttach As Boolean) As Boolean
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Long, ByVal nIndex As Long, ByVal dwNewLong As Long) As Long
    Public Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal lpPrevWndFunc As Long, ByVal hwnd As Long, ByVal msg As Long, ByVal wParam As Long, ByVal lParam As Long) As Long
    Public Declare Function SetCursor Lib "user32" (ByVal hCursor As IntPtr) As Long
    ' Both names may be Nothing, which Mono's in-out VB string marshalling can't take: they go as plain C strings.
    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpClassName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr
    Public Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Long
    Public Declare Function SetCapture Lib "user32" (ByVal hwnd As IntPtr) As IntPtr
    Public Declare Function ReleaseCapture Lib "user32" () As Long
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As IntPtr, ByVal lpString As String, ByVal cch As Integer) As Integer
    Public Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Long, ByVal lpClassName As String, ByVal nMaxCount As Long) As Long
    Public Declare Function GetCursorPos Lib "User32" (ByRef lpPoint As POINT) As Boolean
    Public Declare Function WindowFromPoint Lib "user32.dll" (ByVal pt As POINT) As IntPtr
    Public Declare Function GetWindowDC Lib "user32" (ByVal hwnd As IntPtr) As IntPtr
    Public Declare Function CreateDC Lib "gdi32" Alias "CreateDCA" (ByVal lpDriverName As String, ByVal lpDeviceName As String, ByVal lpOutput As String, ByVal lpInitData As String) As IntPtr
    Public Declare Function DeleteDC Lib "GDI32" Alias "DeleteDC" (ByVal hDC As IntPtr) As IntPtr
    Public Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As EnumDelegate, ByVal lparam As IntPtr) As Boolean
    Public Declare Function EnumDesktopWindows Lib "user32" (ByVal hDesktop As IntPtr,
                    ByVal lpEnumFunc As EnumDelegate, ByVal lparam As IntPtr) As Boolean
    Public Delegate Function EnumDelegate(ByVal hwnd As IntPtr, ByVal lParam As IntPtr) As Boolean
    Public Declare Auto Function GetWindowLong Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal nIndex As Integer) As Long
    Public Declare Function DwmEnableComposition Lib "dwmapi.dll" (ByVal enable As Boolean) As Integer
    Public Declare Function InvalidateRect Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpRect As IntPtr, ByVal bErase As Boolean) As Boolean
    Public Declare Auto Function UpdateWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    Public Declare Auto Function RedrawWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lprcUpdate As IntPtr, ByVal hrgnUpdate As IntPtr, ByVal flags As Integer) As Boolean
    Public Declare Auto Function SetBkMode Lib "gdi32.dll" (ByVal hdc As Integer, ByVal iBkMode As Integer) As Integer
    Public Declare Auto Function SetBkColor Lib "gdi32.dll" (ByVal hdc As Integer, ByVal crColor As Integer) As Integer
    Public Declare Function IsIconic Lib "user32" (ByVal hWnd As System.IntPtr) As Boolean
    Public Declare Function LoadCursorFromFile Lib "user32" Alias "LoadCursorFromFileA" (ByVal lpFileName As String) As IntPtr
    Public Declare Function SetSystemCursor Lib "user32" (ByVal hcur As IntPtr, ByVal id As Long) As Long
    Public Declare Function GetCursor Lib "user32" () As IntPtr
    Public Declare Function CopyIcon Lib "user32" (ByVal hcur As IntPtr) As IntPtr
    Public Declare Function SetWindowPos Lib "user32" (ByVal hwnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As IntPtr, ByVal Y As IntPtr, ByVal cX As IntPtr, ByVal cY As IntPtr, ByVal wFlags As IntPtr) As Boolean
    Public Declare Function GetDesktopWindow Lib "user32" () As IntPtr
    Public Declare Function GetWindowRect Lib "user32" (ByVal hwnd As IntPtr, ByRef lpRect As ProjectionTools.RECT2) As Long
    Public Declare Function GetWindowPlacement Lib "user32" (ByVal hwnd As IntPtr, ByRef lpRect As WINDOWPLACEMENT) As Boolean
    Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As Long) As Long
    Public Declare Function ReleaseDC Lib "user32" (ByVal hwnd As IntPtr, ByVal hdc As Long) As Long
    Public Declare Function IsChild Lib "user32.dll" (ByVal hWndParent As IntPtr, ByVal hwnd As IntPtr) As Boolean
    Public Declare Function GetParent Lib "user32" (ByVal hwnd As IntPtr) As IntPtr
    Public Declare Function GetNextWindow Lib "user32" Alias "GetWindow" (ByVal hwnd As IntPtr, ByVal wFlag As Integer) As IntPtr
    Public Declare Auto Function ShowWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal nCmdShow As Long) As Long
    Private Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal uAction As  _
                                                                                              Integer, ByVal uParam As Integer, ByRef lpvParam As Integer, ByVal fuWinIni As Integer) As  _
                                                    Long
    Private Const SPI_SETSCREENSAVEACTIVE As Integer = 17
    Private Const SPI_GETSCREENSAVEACTIVE As Integer = 16

    Public Structure POINT
        Dim x As Integer
        Dim y As Integer
    End Structure

    ''' <summary>
    ''' The length field must be set to the structure's size before GetWindowPlacement is called, as
    ''' the Win32 API requires.
    ''' </summary>
    Public Structure WINDOWPLACEMENT
        Dim length As Integer
        Dim flags As Integer
        Dim showCmd As Integer
        Dim minPosition As POINT
        Dim maxPosition As POINT
        Dim normalPosition As ProjectionTools.RECT2
    End Structure
    Public projectedWindowIsTopMost As Boolean = False
    Public ShowOnlyVisibleWindowsInList As Boolean
    Public Declare Auto Function SendMessage Lib "user32.dll" (
                         ByVal hWnd As IntPtr,
                         ByVal Msg As Int32, ByVal wParam As Int32,
                         ByVal lParam As Int32
                         ) As Int32
    ''' <summary>
    ''' Walks the z-order downward from myHwnd with GW_HWNDNEXT until the next handle is zero, and
    ''' returns the last non-zero handle, the bottom-most top-level window below this one. If myHwnd
    ''' is zero the loop never runs and the result is IntPtr.Zero.
    ''' </summary>
    Public Function GetEntireDesktopHwnd() As IntPtr
        Dim hEach As IntPtr
        Dim hLast As IntPtr

        hEach = myHwnd
        While Not hEach.Equals(IntPtr.Zero)
            hLast = hEach
            hEach = GetNextWindow(hEach, GW_HWNDNEXT)
        End While
        GetEntireDesktopHwnd = hLast
    End Function

    ''' <summary>
    ''' Returns True as soon as any of the nine characters \ / : * ? &lt; &gt; | or a double quote
    ''' is found, so "a:b.txt" stops at the third check; an empty name passes every check and
    ''' returns False.
    ''' </summary>
    Public Function FilenameHasIllegalCharacters(ByVal strFilename As String) As Boolean

        If InStr(strFilename, "\") > 0 Then
            FilenameHasIllegalCharacters = True
            Exit Function
        End If

        If InStr(strFilename, "/") > 0 Then
            FilenameHasIllegalCharacters = True
            Exit Function
        End If

        If InStr(strFilename, ":") > 0 Then
            FilenameHasIllegalCharacters = True
            Exit Function
        End If

        If InStr(strFilename, "*") > 0 Then
            FilenameHasIllegalCharacters = True
            Exit Function
        End If

        If InStr(strFilename, "?") > 0 Then
            FilenameHasIllegalCharacters = True
            Exit Function
        End If

        If InStr(strFilename, "<") > 0 Then
            FilenameHasIllegalCharacters = True
            Exit Function
        End If

        If InStr(strFilename, ">") > 0 Then
            FilenameHasIllegalCharacters = True
            Exit Function
        End If

        If InStr(strFilename, "|") > 0 Then
            FilenameHasIllegalCharacters = True
            Exit Function
        End If

        If InStr(strFilename, """") > 0 Then
            FilenameHasIllegalCharacters = True
            Exit Function
        End If

        FilenameHasIllegalCharacters = False

    End Function
    ''' <summary>
    ''' Each entry is stamped with the current date and time, appended to projectorInterfaceLog.txt
    ''' and prepended to the log form, so the newest line is on top.
    ''' </summary>
    Public Sub addLog(ByVal st As String)
        Dim now As Date = Date.Now
        Dim t As String = now & " : " & st
        ' Any file error (missing folder, locked file) is swallowed so logging can never break the
        ' caller.
        Try
            Dim file As TextWriter = IO.File.AppendText(Tools.logDir + "projectorInterfaceLog.txt")
            file.WriteLine(t)
            file.Flush()
            file.Close()
        Catch ex As Exception
        End Try


        ' Also swallowed, so logging works before myLogForm exists or after it is disposed.
        Try
            Tools.myLogForm.output.Text = t & vbCrLf & Tools.myLogForm.output.Text
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Collection.Remove throws for an unknown key, which turns into a False result; the config
    ''' file is rewritten in both cases and its write result is not reported.
    ''' </summary>
    Public Function removeSetting(ByVal n As String) As Boolean
        Dim result As Boolean = True
        Try
            settings.Remove(n)
        Catch ex As Exception
            result = False
        End Try
        saveSettings()
        Return result
    End Function
    ''' <summary>
    ''' Joins every setting as name=value separated by &amp;, so two settings a=1 and b=2 become
    ''' "a=1&amp;b=2", and overwrites config.txt through createFile, returning its success flag.
    ''' </summary>
    Private Function saveSettings() As Boolean
        Dim i
        Dim t As Setting
        Dim configFileText As String = ""
        For i = 1 To settings.Count
            t = settings.Item(i)
            If Not configFileText = "" Then configFileText = configFileText & "&"
            configFileText &= t.name & "=" & t.value
        Next
        Return createFile(configFileName, configFileText)
    End Function

    Public Function checkFileExists(ByVal fn As String) As Boolean
        Return IO.File.Exists(fn)
    End Function

    ''' <summary>
    ''' The first call records whether the screen saver was active; a failed query counts as
    ''' inactive. The setting is only switched when it was originally active, so a machine with the
    ''' screen saver off is never touched, and screenSaver(True) restores it after
    ''' screenSaver(False).
    ''' </summary>
    Public Sub screenSaver(ByVal Active As Boolean)
        Dim i As Long
        If originalScreenSaverState = -1 Then
            ' lpvParam is ByRef, so the API writes the current state straight into
            ' originalScreenSaverState.
            i = SystemParametersInfo(SPI_GETSCREENSAVEACTIVE, 0, originalScreenSaverState, 0)
            If i = 0 Then originalScreenSaverState = 0
        End If
        If originalScreenSaverState = 1 Then SystemParametersInfo(SPI_SETSCREENSAVEACTIVE, IIf(Active, 1, 0), 0, 0)
    End Sub

    ''' <summary>
    ''' Image.FromFile hands libgdiplus the literal path, while a FileStream maps it as the other
    ''' file calls do. The stream stays open for the image's lifetime.
    ''' </summary>
    Private Function loadImage(ByVal path As String) As System.Drawing.Image
        Return System.Drawing.Image.FromStream(New FileStream(path, FileMode.Open, FileAccess.Read))
    End Function

    ''' <summary>
    ''' endIt lets projectorClosing go on while projecting. The close is posted, so it also works
    ''' from inside projectorClosing.
    ''' </summary>
    Public Sub prepareToEnd()
        ProjectionTools.endIt = True
        ProjectionTools.stopProjection()
        form1.BeginInvoke(New MethodInvoker(AddressOf form1.Close))
    End Sub

    ''' <summary>
    ''' Builds the display string from myVersion one character at a time, putting a dot before every
    ''' character after the first.
    ''' </summary>
    Public Sub createVersionText()
        Dim i
        Dim v As String
        For i = 1 To Len(myVersion)
            If i > 1 Then v = v + "."
            v = v + Mid(myVersion, i, 1)
        Next
        versionText = "version " + v
    End Sub
    ''' <summary>
    ''' Performs a GET with redirects followed and a 3 second timeout, and returns the body decoded
    ''' as UTF-8 when the status is OK. A response that completes without OK returns "-1".
    ''' </summary>
    Public Function callURL(ByVal URL As String) As String
        Dim response As System.Net.HTTPWebResponse

        Try
            Dim request As System.Net.HTTPWebRequest
            request = System.Net.WebRequest.Create(URL)
            request.AllowAutoRedirect = True
            request.Timeout = 3000

            Try

                response = request.GetResponse()
                If response.StatusCode = System.Net.HttpStatusCode.OK Then
                    Dim responseStream As System.IO.Stream
                    responseStream = response.GetResponseStream()
                    Dim responseEncoding As System.Text.Encoding = System.Text.Encoding.UTF8
                    Dim streamReader As New System.IO.StreamReader(responseStream, responseEncoding)
                    Return streamReader.ReadToEnd
                Else
                    Return "-1"
                End If
            Catch ex As System.Net.WebException
                ' A network failure or timeout surfaces to the caller as an Exception with message
                ' "Unable to execute URL." and the original error inside.
                Throw New Exception("Unable to execute URL.", ex)
            Finally
                ' The response is closed on every path, including after the body has been read and
                ' returned.
                If Not IsNothing(response) Then
                    response.Close()
                End If
            End Try
        Catch ex As Exception
            Throw New Exception("Unable to execute URL.", ex)
        End Try

    End Function
    ''' <summary>
    ''' Creates or overwrites baseDir + fname with the text; any exception, such as a read-only
    ''' Program Files folder, yields False instead of propagating.
    ''' </summary>
    Public Function createFile(ByVal fname As String, ByVal text As String) As Boolean
        Try
            Dim file As TextWriter
            file = IO.File.CreateText(Tools.baseDir + fname)
            file.Write(text)
            file.Flush()
            file.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Called with each window message; only the message numbers below are acted on and everything
    ''' else is ignored.
    ''' </summary>
    Public Function MyWndProc(ByVal m As System.Windows.Forms.Message) As Long
        ' Messages from the screen-sharing engine arrive as WM_USER + n, e.g. WM_USER + 1 = &H401.
        ' On WM_USER + 1, a set closingOldProj absorbs exactly one close message by clearing the
        ' flag. Otherwise the projection and all forms are closed.
        ' Mono raises its own mouse-enter as WM_USER + 1 when the pointer comes onto this window; the
        ' close is the one that comes while the pointer is elsewhere.
        If m.Msg = WM_USER + 1 AndAlso form1 IsNot Nothing AndAlso Not form1.Bounds.Contains(Control.MousePosition) Then
            If Not ProjectionTools.closingOldProj Then
                ProjectionTools.closeOP(Nothing, Nothing)
                form1.closeAll(Nothing, Nothing)
            Else
                ProjectionTools.closingOldProj = False
            End If

        ElseIf m.Msg = WM_USER + 3 Then
            Console.WriteLine("msg from VNC :  Failed to connect to ISProjector")
            addLog(" **** received WM_USER+3 - failed to connect to ISProjector wp=" & m.WParam.ToString)

        ElseIf m.Msg = WM_USER + 4 Then
            Console.WriteLine("msg from VNC : WM_USER + 4")
            addLog("msg from VNC : WM_USER + 4")

        ElseIf m.Msg = WM_USER + 5 Then
            'exit vnc

        ElseIf m.Msg = WM_USER + 6 Then
            ' Focus loss is reported either to FlashModule or to the notification label, depending
            ' on which projector front end is in use.
            Console.WriteLine("msg from VNC : Out of focus")
            If Preferences.useInternalProjector Then
                FlashModule.sendNotification(ProjectorNotification.PROJECTION_SUSPENDED)
            Else
                Tools.setNotification(True, "Projection suspended - window not in focus", Tools.NT_NOTIFYING)
            End If

        ElseIf m.Msg = WM_USER + 7 Then
            ' On regaining focus the label goes back to the projected area's title with the
            ' "Showing: " prefix.
            Console.WriteLine("msg from VNC : Back in focus")
            If Preferences.useInternalProjector Then
                FlashModule.sendNotification(ProjectorNotification.PROJECTED_AREA_TITLE)
            Else
                Tools.setNotification(True, ProjectionTools.projectedAreaTitle, NT_SHOWING)
            End If


        ElseIf m.Msg = WM_USER + 8 Then
            ' The engine signals that it has released its driver; ProjectionTools reads this flag.
            ProjectionTools.driverIsBeingUsed = False

        ElseIf m.Msg = WM_USER + 9 Then
            ' Resize and move messages are acted on only while projectFS is PRFS_NONE.
            If ProjectionTools.projectFS = ProjectionTools.PRFS_NONE Then
                Console.WriteLine("msg from VNC : resized")
                projectedWindowModified(True)
            End If
        ElseIf m.Msg = WM_USER + 10 Then
            ' A move only redraws the contour at once, while a resize (WM_USER + 9) goes through
            ' the delayed path in projectedWindowModified.
            If ProjectionTools.projectFS = ProjectionTools.PRFS_NONE Then
                Console.WriteLine("msg from VNC : moved")
                projectedWindowModified(False)
            End If
        ElseIf m.Msg = WM_USER + 11 Then
            ' The engine reports it is ready; FlashModule takes it from here.
            FlashModule.red5OPReady()

        ElseIf m.Msg = Tools.WM_LBUTTONUP Then
            onWandMouseUp()

        ElseIf m.Msg = Tools.WM_MOUSEMOVE Then
            onWandMouseMove()

        End If
    End Function
    ''' <summary>
    ''' A move redraws the contour immediately. A resize pauses reprojection and restarts a
    ''' one-second timer, so a burst of resize messages leads to one notifyProjectedWindowResized
    ''' call a second after the last one.
    ''' </summary>
    Public Sub projectedWindowModified(ByVal resized As Boolean)
        If resized Then
            ' do this in the background
            FlashModule.red5ReprojectingWindow_Pause()
            If resizeTimer Is Nothing Then
                resizeTimer = New System.Windows.Forms.Timer
                AddHandler resizeTimer.Tick, AddressOf notifyProjectedWindowResized
            End If
            ' Stopping before setting the interval restarts the countdown from zero on each new
            ' resize.
            resizeTimer.Stop()
            resizeTimer.Interval = 1000
            resizeTimer.Enabled = True
            resizeTimer.Start()
        Else
            ProjectionTools.redrawProjectingContour()
        End If
    End Sub
    ''' <summary>
    ''' Timer Tick handler, also callable directly since both arguments are optional. It stops the
    ''' timer so it fires only once per burst, then redraws the contour and sends the new size.
    ''' </summary>
    Public Sub notifyProjectedWindowResized(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
        addLog("Projected window resized")
        resizeTimer.Stop()
        ProjectionTools.redrawProjectingContour()
        Dim h As Integer
        Dim w As Integer
        ' Size comes from selectedRegion, so a region with left 100 and right 740 reports a width
        ' of 640.
        w = Tools.selectedRegion.right - Tools.selectedRegion.left
        h = Tools.selectedRegion.bottom - Tools.selectedRegion.top
        FlashModule.red5ProjectedWindowResized(w, h)
        FlashModule.red5ReprojectingWindow_Resume()
        Console.WriteLine("sending to flash : resized")
    End Sub
    Public Sub DrawFrameAroundWindow()
        myDraftingContourForm.draw()
    End Sub

    ''' <summary>
    ''' Starts a wand drag: shows the drafting contour, captures the mouse to myHwnd so moves and
    ''' the button release come to MyWndProc even over other windows, and sets mouseIsDown, which
    ''' gates the move and up handlers.
    ''' </summary>
    Public Sub onWandMouseDown()

        myDraftingContourForm.Show()
        myDraftingContourForm.resetPen(CONTOUR_SELECTING)
        SetCapture(myHwnd)
        SetCursor(ProjectionTools.hCursor)
        ProjectionTools.mouseIsDown = True
    End Sub

    ''' <summary>
    ''' True when the handle is the main window, the contour window, or a child of either.
    ''' </summary>
    Private Function pointingAtMyself(ByVal targetHwnd As IntPtr) As Boolean
        Return IsChild(myHwnd, targetHwnd) Or targetHwnd.Equals(myHwnd) Or IsChild(contourHwnd, targetHwnd) Or targetHwnd.Equals(contourHwnd)
    End Function
    ''' <summary>
    ''' Only acts while a drag is in progress. The window is looked up 20 pixels above the cursor,
    ''' and a handle belonging to this program is cleared to zero so it can't be selected.
    ''' </summary>
    Public Sub onWandMouseMove()

        If ProjectionTools.mouseIsDown Then
            GetCursorPos(ProjectionTools.mousePT)
            ProjectionTools.mousePT.y = ProjectionTools.mousePT.y - 20
            ProjectionTools.pointedWindowHwnd = WindowFromPoint(ProjectionTools.mousePT)
            If pointingAtMyself(ProjectionTools.pointedWindowHwnd) Then
                ProjectionTools.pointedWindowHwnd = IntPtr.Zero
            Else
                DrawFrameAroundWindow()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The drafting contour is hidden on every button-up. Selection completes only when a drag is
    ''' active and a window is pointed at; releasing over nothing keeps the capture and mouseIsDown
    ''' set, so dragging can continue.
    ''' </summary>
    Public Sub onWandMouseUp()
        myDraftingContourForm.hideNow()
        If (ProjectionTools.mouseIsDown And Not ProjectionTools.pointedWindowHwnd.ToInt32 = 0) Then
            ' The selection event fires before the capture is released and mouseIsDown is cleared.
            PrEvents.raiseSelectedWindowReady(True)
            ReleaseCapture()
            ProjectionTools.mouseIsDown = False
        End If


    End Sub
    Public Sub openBrowserAt(ByVal uri As String)
        Process.Start(uri)
    End Sub
    ''' <summary>
    ''' Shows or hides the pen button on the main form when noPenOnProjectedArea is set, otherwise
    ''' the pen box on the projecting contour form.
    ''' </summary>
    Public Sub showPenButton(Optional ByVal showIt As Boolean = True)
        If Preferences.noPenOnProjectedArea Then
            form1.penButton.Visible = showIt
        Else
            myProjectingContourForm.penBox.Visible = showIt
        End If

    End Sub
    Public Sub checkFolder(ByVal fn As String)
        Dim dir As String = baseDir + fn
        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If
    End Sub
    ''' <summary>
    ''' Setting TopMost on and then off lifts the form above other windows without leaving it pinned
    ''' there, and SW_RESTORE brings it back if it was minimised.
    ''' </summary>
    Public Sub bringUp(ByVal frm As Form)
        frm.Show()
        frm.TopMost = True
        ShowWindow(frm.Handle, SW_RESTORE)
        frm.TopMost = False
    End Sub

    ''' <summary>
    ''' The "Showing: " prefix is added only for NT_SHOWING. The stop button appears only for
    ''' NT_SHOWING and NT_CONNECTING, and only when the internal projector is not used.
    ''' </summary>
    Public Sub setNotification(ByVal showIt As Boolean, Optional ByVal text As String = "", Optional ByVal type As Integer = NT_NOTIFYING)
        form1.notificationLabel.Text = IIf(type = NT_SHOWING, "Showing: ", "") & text
        form1.notificationLabel.Visible = showIt
        form1.stopProjectionButton.Visible = Not Preferences.useInternalProjector And (type = NT_SHOWING Or type = NT_CONNECTING)
    End Sub
    ''' <summary>
    ''' One-shot delayed call: removeTimer is attached before func, so on the first tick the timer
    ''' is stopped and disposed before func runs and func runs once. The delay is in milliseconds;
    ''' the returned timer lets the caller stop it before it fires.
    ''' </summary>
    Public Function callLater(ByVal func As EventHandler, ByVal delay As Long) As Timer
        Dim newTimer As Timer = New Timer
        AddHandler newTimer.Tick, AddressOf removeTimer
        AddHandler newTimer.Tick, func
        newTimer.Interval = delay
        newTimer.Enabled = True
        newTimer.Start()
        Return newTimer
    End Function
    ''' <summary>
    ''' Shared Tick handler that ends a timer after its first tick.
    ''' </summary>
    Public Sub removeTimer(ByVal sender As Object, ByVal e As EventArgs)
        Dim t As Timer = CType(sender, System.Windows.Forms.Timer)
        t.Stop()
        t.Dispose()
    End Sub
    ''' <summary>
    ''' Enumerates the top-level windows of the current desktop synchronously through
    ''' checkIfWindowIsSC, which sets SCHWND. The preference is copied into the module field before
    ''' the enumeration starts.
    ''' </summary>
    Public Sub beginFindingSCHWND()
        Dim cb
        cb = New EnumDelegate(AddressOf Tools.checkIfWindowIsSC)
        ShowOnlyVisibleWindowsInList = Preferences.ShowOnlyVisibleWindowsInList
        EnumDesktopWindows(System.IntPtr.Zero, cb, Nothing)
    End Sub

    ''' <summary>
    ''' Enumeration callback: returning False stops the enumeration at the first match, True moves
    ''' on to the next window.
    ''' </summary>
    Public Function checkIfWindowIsSC(ByVal hwnd As IntPtr, ByVal lParam As IntPtr) As Boolean
        Dim title As String   'Window title
        Dim style As Long

        style = GetWindowLong(hwnd, GWL_STYLE)

        ' Only windows that are visible and have a caption bar are inspected.
        If (style And WS_VISIBLE) <> 0 AndAlso (style And WS_CAPTION) <> 0 Then
            ' GetWindowText needs a pre-sized buffer; 255 spaces give room for the title, and Trim
            ' drops the unused padding.
            title = Space(255)
            GetWindowText(hwnd, title, 255)
            title = Trim(title)

            ' A match needs a title longer than one character, a window other than this program's
            ' main window, and the room name somewhere in the title.
            If Not (hwnd.Equals(myHwnd)) And title.Length > 1 And
            Not (title.IndexOf(Preferences.roomName) = -1) Then
                SCHWND = hwnd
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Errors go to FlashModule when the internal projector is used, otherwise to a modal message
    ''' box with type as the caption.
    ''' </summary>
    Public Sub displayError(ByVal type As String, ByVal msg As String)
        If Preferences.useInternalProjector Then
            addLog("Sending error message to flash")
            FlashModule.sendError(type, msg)
        Else
            System.Windows.Forms.MessageBox.Show(msg, type)
        End If
    End Sub
End Module
