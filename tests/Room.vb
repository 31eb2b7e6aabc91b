Imports System.IO
Imports System.Threading

''' <summary>
''' The room around the Projector under test. The Projector runs in this process from its own Main
''' on a UI thread, as the room starts it. The room plays its calls from a movie file that this side
''' appends to, and reads the Projector's calls to the room from standard output.
''' </summary>
Public Module Room
    Public Const MOVIE As String = "/tmp/projector-tests.swf"
    Public Const ROOM_NAME As String = "Room42"
    Private ui As Thread
    Private calls As New CallLog
    ''' <summary>
    ''' The movie and FlashVars that the Projector loaded at start.
    ''' </summary>
    Public loadedMovie, loadedFlashVars As String

    ''' <summary>
    ''' Starts the Projector unless it runs, and gives it the room settings of an operator.
    ''' After a close, a new start begins as a new process would, with the room not yet told.
    ''' </summary>
    Public Sub start()
        If ui IsNot Nothing AndAlso ui.IsAlive Then
            onUi(Sub() Tools.form1.TabControl1.SelectedIndex = 0)
            Return
        End If
        Console.SetOut(calls)
        File.WriteAllText(MOVIE, "")
        Tools.form1 = Nothing
        Tools.frmRegion = Nothing
        Tools.mySettingsCapt = Nothing
        FlashModule.alreadyNotified = False
        Preferences.roomID = 0
        ui = New Thread(AddressOf MainForm.Main)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        waitFor(Function() Tools.form1 IsNot Nothing AndAlso Tools.form1.projectorCommunicator.Movie IsNot Nothing, False)
        onUi(Sub()
                 loadedMovie = Tools.form1.projectorCommunicator.Movie
                 loadedFlashVars = Tools.form1.projectorCommunicator.FlashVars
                 Tools.form1.projectorCommunicator.Movie = MOVIE
             End Sub)
        sendRoomSettings(True)
    End Sub

    Public Sub sendRoomSettings(ByVal isOperator As Boolean, Optional ByVal internalProjector As Boolean = False, Optional ByVal autoName As String = "shot",
                                Optional ByVal doAutoName As Boolean = False, Optional ByVal uploadImmediately As Boolean = False,
                                Optional ByVal uploadServer As String = "127.0.0.1:8089")
        Preferences.userNo = 0
        send("sendRoomSettings", "7", ROOM_NAME, "42", "127.0.0.1", uploadServer, isOperator, "100", "100", "800", "600", "80", False, internalProjector,
             "5", "1000", "5900", "5901", autoName, "1", False, doAutoName, uploadImmediately)
        waitFor(Function() Preferences.userNo = 7)
    End Sub

    ''' <summary>
    ''' The Projector started, with no projection, no contour and no engine running: what a projection
    ''' left is stopped with the STOP button, and the region form is cancelled.
    ''' </summary>
    Public Sub idle()
        start()
        onUi(Sub()
                 If Tools.form1.stopProjectionButton.Visible Then Tools.form1.stopProjectionButton.PerformClick()
                 If Tools.frmRegion IsNot Nothing AndAlso Tools.frmRegion.Visible Then Tools.frmRegion.btnCancel.PerformClick()
                 ProjectionTools.closeOP()
             End Sub)
        send("showYourself")
        waitFor(Function() Tools.form1.Location = New Drawing.Point(Preferences.ProjectorX, Preferences.ProjectorY))
        waitFor(Function() engineWindow() = IntPtr.Zero, False)
    End Sub

    Public Function engineWindow() As IntPtr
        Return Tools.FindWindow(Nothing, "Projector Tray Icon42")
    End Function

    ''' <summary>
    ''' The ';' fields that the newest running op4.exe was started with, or Nothing.
    ''' </summary>
    Public Function engineFields() As String()
        For Each dir As String In Directory.GetDirectories("/proc").OrderByDescending(Function(d) File.GetCreationTime(d))
            Try
                Dim args() As String = File.ReadAllText(dir & "/cmdline").Split(ChrW(0))
                Dim at As Integer = Array.FindIndex(args, Function(a) a.EndsWith("op4.exe"))
                If at >= 0 Then Return String.Join(" ", args.Skip(at + 1)).Trim(ChrW(0), " "c).Split(";"c)
            Catch ex As IOException
            End Try
        Next
        Return Nothing
    End Function

    Private windows As New Dictionary(Of String, Form)

    ''' <summary>
    ''' Another application's window with this title, shown at this place; its X top-level window.
    ''' </summary>
    Public Function openWindow(ByVal title As String, ByVal bounds As Rectangle) As IntPtr
        onUi(Sub()
                 If Not windows.ContainsKey(title) OrElse windows(title).IsDisposed Then
                     windows(title) = New Form With {.Text = title, .StartPosition = FormStartPosition.Manual}
                 End If
                 windows(title).Bounds = bounds
                 windows(title).Show()
             End Sub)
        waitFor(Function() shown(Tools.FindWindow(Nothing, title)), False)
        Return Tools.FindWindow(Nothing, title)
    End Function

    ''' <summary>
    ''' Whether X has mapped this window, so that it can be clicked and take the focus.
    ''' </summary>
    Public Function shown(ByVal hwnd As IntPtr) As Boolean
        Return (Tools.GetWindowLong(hwnd, Tools.GWL_STYLE) And Tools.WS_VISIBLE) <> 0
    End Function

    Public Function window(ByVal title As String) As Form
        Return windows(title)
    End Function

    ''' <summary>
    ''' The newest window with this title that is not the Projector's own, once it is mapped.
    ''' </summary>
    Public Function messageBox(ByVal title As String) As IntPtr
        waitFor(Function() shown(Tools.FindWindow(Nothing, title)) And Tools.FindWindow(Nothing, title) <> Tools.GetParent(Tools.myHwnd), False)
        Return Tools.FindWindow(Nothing, title)
    End Function

    ''' <summary>
    ''' Closes the message box with this title as its close box does.
    ''' </summary>
    Public Sub closeMessageBox(ByVal title As String)
        Dim box As IntPtr = messageBox(title)
        Tools.PostMessage(box, Tools.WM_CLOSE, IntPtr.Zero, IntPtr.Zero)
        waitFor(Function() Tools.FindWindow(Nothing, title) <> box, False)
    End Sub

    ''' <summary>
    ''' Starts the upload page's stand-in on this port, saving under this folder, for this process's life.
    ''' </summary>
    Public Sub startUploadServer(ByVal port As Integer, ByVal folder As String)
        Dim exe As String = Path.Combine(Path.GetDirectoryName(GetType(Room).Assembly.Location), "upload.exe")
        Dim server As Diagnostics.Process = Process.Start(New ProcessStartInfo("mono", exe & " " & port & " " & folder) With {.UseShellExecute = False})
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() server.Kill()
        Threading.Thread.Sleep(1000)
    End Sub

    ''' <summary>
    ''' Drags the wand onto the point, waiting for the Projector to take the press and the move.
    ''' </summary>
    Public Sub dragWand(ByVal wand As PictureBox, ByVal x As Integer, ByVal y As Integer)
        ProjectionTools.pointedWindowHwnd = IntPtr.Zero
        Dim start As Drawing.Point = onUi(Function() wand.PointToScreen(New Drawing.Point(16, 16)))
        xdotool("mousemove " & start.X & " " & start.Y & " mousedown 1")
        waitFor(Function() ProjectionTools.mouseIsDown)
        Try
            xdotool("mousemove " & x & " " & y)
            waitFor(Function() ProjectionTools.pointedWindowHwnd <> IntPtr.Zero)
        Finally
            xdotool("mouseup 1")
        End Try
    End Sub

    Public Sub xdotool(ByVal args As String)
        Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    ''' <summary>
    ''' Appends one room call to the movie; booleans go as &lt;true/&gt; and &lt;false/&gt;.
    ''' </summary>
    Public Sub send(ByVal name As String, ByVal ParamArray args() As Object)
        Dim line As String = "<invoke name=""" & name & """ returntype=""xml""><arguments>"
        For Each a As Object In args
            line &= If(TypeOf a Is Boolean, If(a, "<true/>", "<false/>"), "<string>" & Security.SecurityElement.Escape(a) & "</string>")
        Next
        File.AppendAllText(MOVIE, line & "</arguments></invoke>" & vbLf)
    End Sub

    Public Sub onUi(ByVal action As Action)
        Tools.form1.Invoke(action)
    End Sub

    ''' <summary>
    ''' For what waits for the user, as a menu does: the action goes on while this side goes on.
    ''' </summary>
    Public Sub onUiLater(ByVal action As Action)
        Tools.form1.BeginInvoke(action)
    End Sub

    Public Function onUi(Of T)(ByVal f As Func(Of T)) As T
        Return Tools.form1.Invoke(f)
    End Function

    ''' <summary>
    ''' Waits up to the timeout for the condition, read on the UI thread unless onUiThread is False.
    ''' </summary>
    Public Sub waitFor(ByVal condition As Func(Of Boolean), Optional ByVal onUiThread As Boolean = True, Optional ByVal timeoutMs As Integer = 10000)
        Dim until As Date = Date.Now.AddMilliseconds(timeoutMs)
        While Not If(onUiThread, onUi(condition), condition())
            If Date.Now > until Then Throw New TimeoutException("The Projector did not get there in time.")
            Thread.Sleep(50)
        End While
    End Sub

    ''' <summary>
    ''' How many calls the room has had so far, to wait for the ones after it.
    ''' </summary>
    Public Function mark() As Integer
        Return calls.count()
    End Function

    ''' <summary>
    ''' The first call to the room with this name after the mark.
    ''' </summary>
    Public Function waitForCall(ByVal name As String, ByVal since As Integer, Optional ByVal timeoutMs As Integer = 10000) As String
        Dim found As String = Nothing
        waitFor(Function()
                    found = calls.find("<invoke name=""" & name & """", since)
                    Return found IsNot Nothing
                End Function, False, timeoutMs)
        Return found
    End Function

    Public Function callsSince(ByVal name As String, ByVal since As Integer) As Integer
        Return calls.countOf("<invoke name=""" & name & """", since)
    End Function

    ''' <summary>
    ''' Standard output, kept line by line and passed on.
    ''' </summary>
    Private Class CallLog
        Inherits TextWriter
        Private ReadOnly original As TextWriter = Console.Out
        Private ReadOnly lines As New List(Of String)
        Private current As New Text.StringBuilder

        Public Overrides ReadOnly Property Encoding As Text.Encoding
            Get
                Return original.Encoding
            End Get
        End Property

        Public Overrides Sub Write(ByVal value As Char)
            original.Write(value)
            SyncLock lines
                If value = ControlChars.Lf Then
                    lines.Add(current.ToString())
                    current.Clear()
                Else
                    current.Append(value)
                End If
            End SyncLock
        End Sub

        Public Function count() As Integer
            SyncLock lines
                Return lines.Count
            End SyncLock
        End Function

        Public Function find(ByVal start As String, ByVal since As Integer) As String
            SyncLock lines
                Return lines.Skip(since).FirstOrDefault(Function(l) l.StartsWith(start))
            End SyncLock
        End Function

        Public Function countOf(ByVal start As String, ByVal since As Integer) As Integer
            SyncLock lines
                Return lines.Skip(since).Count(Function(l) l.StartsWith(start))
            End SyncLock
        End Function
    End Class
End Module
