Imports System.Xml

''' <summary>
''' The bridge to the room. The room calls in through projectorCommunicator_FlashCall; each call to
''' the room below goes out as ExternalInterface XML under its own name, with its own arguments.
''' </summary>
Module FlashModule
    ''' <summary>
    ''' Set once the room knows the Projector is closing, so projectorClosing lets the retried close
    ''' go on.
    ''' </summary>
    Public alreadyNotified As Boolean = False

    ''' <summary>
    ''' The room's movie gets the connection values parsed from the command line as FlashVars.
    ''' </summary>
    Public Sub loadFlash()
        form1.projectorCommunicator.FlashVars = "userNo=" & form1.userNo & "&vsRtmp=" & form1.vsRtmp & "&vs=" & form1.vs & _
            "&vsPort=" & form1.vsPort & "&roomID=" & form1.roomID
        form1.projectorCommunicator.Movie = baseDir & "projector.swf"
    End Sub

    ''' <summary>
    ''' The i-th argument's text; a &lt;true/&gt; or &lt;false/&gt; argument reads as its name.
    ''' </summary>
    Private Function arg(ByVal args As XmlNode, ByVal i As Integer) As String
        Dim node As XmlNode = args.ChildNodes(i)
        If node.Name = "true" Or node.Name = "false" Then Return node.Name
        Return node.InnerText
    End Function

    Public Sub sendRoomSettings(ByVal args As XmlNode)
        Preferences.userNo = arg(args, 0)
        Preferences.roomName = arg(args, 1)
        Preferences.roomID = arg(args, 2)
        Preferences.originIP = arg(args, 3)
        Preferences.uploadServerIP = arg(args, 4)
        Preferences.isOperator = arg(args, 5)
        Preferences.ProjectorX = arg(args, 6)
        Preferences.ProjectorY = arg(args, 7)
        Preferences.regionMaxWidth = arg(args, 8)
        Preferences.regionMaxHeight = arg(args, 9)
        Preferences.imageQuality = arg(args, 10)
        Preferences.minimizeConference = arg(args, 11)
        Preferences.useInternalProjector = arg(args, 12)
        Preferences.maxTryingToConnect = arg(args, 13)
        Preferences.tryingToConnectInterval = arg(args, 14)
        Preferences.listeningPort = arg(args, 15)
        Preferences.securityPort = arg(args, 16)
        Preferences.autoName = arg(args, 17)
        Preferences.autoNameCounter = arg(args, 18)
        Preferences.capturePrimaryOnly = arg(args, 19)
        Preferences.doAutoName = arg(args, 20)
        Preferences.uploadImmediately = arg(args, 21)
        form1.setConnectedState(True)
    End Sub

    Public Sub sendProjectionSettings(ByVal args As XmlNode)
        Preferences.noSound = arg(args, 0)
        Preferences.removeWallPaper = arg(args, 1)
        Preferences.noPenOnProjectedArea = arg(args, 2)
        Preferences.hideOtherWindows = arg(args, 3)
        Preferences.ShowOnlyVisibleWindowsInList = arg(args, 4)
        Preferences.projectParentWindows = arg(args, 5)
        Preferences.useDriver = arg(args, 6)
        Preferences.bitsPerPixel = arg(args, 7)
        Preferences.disableAero = arg(args, 8)
        ' projectorClosing turns Aero composition back on.
        If Preferences.disableAero Then
            Try
                Tools.DwmEnableComposition(False)
            Catch ex As Exception
                Tools.addLog("Could not disable Aero.  This is only supported on Windows Vista, and Windows 7.")
            End Try
        End If
    End Sub

    Public Sub sendDrawingSettings(ByVal args As XmlNode)
        Preferences.penColor = arg(args, 0)
        Preferences.penThickness = arg(args, 1)
    End Sub

    Public Sub showYourself()
        form1.Location = New Drawing.Point(Preferences.ProjectorX, Preferences.ProjectorY)
        form1.setShowState(True)
    End Sub

    Public Sub endRoom()
        Tools.prepareToEnd()
    End Sub

    Public Sub onProjectorClosing()
        callRoom("onProjectorClosing")
        alreadyNotified = True
    End Sub

    ''' <summary>
    ''' One call with a title and a handle for each window; projectApplication takes the handle
    ''' back as a decimal Int32.
    ''' </summary>
    Public Sub sendApplications()
        Dim args As New ArrayList
        For Each app As AppInfo In Tools.applications
            args.Add(app.title)
            args.Add(app.hwnd.ToInt32())
        Next
        callRoom("sendApplications", args.ToArray())
    End Sub

    Public Sub sendNotification(ByVal type As String)
        callRoom("sendNotification", type)
    End Sub

    Public Sub sendError(ByVal type As String, ByVal msg As String)
        callRoom("sendError", type, msg)
    End Sub

    Public Sub red5OPReady()
        callRoom("red5OPReady")
    End Sub

    Public Sub red5ReprojectingWindow_Pause()
        callRoom("red5ReprojectingWindow_Pause")
    End Sub

    Public Sub red5ReprojectingWindow_Resume()
        callRoom("red5ReprojectingWindow_Resume")
    End Sub

    Public Sub red5ProjectedWindowResized(ByVal w As Integer, ByVal h As Integer)
        callRoom("red5ProjectedWindowResized", w, h)
    End Sub

    Public Sub onInitProjection()
        callRoom("onInitProjection")
    End Sub

    Public Sub setProjectorLocation(ByVal x As Integer, ByVal y As Integer)
        callRoom("setProjectorLocation", x, y)
    End Sub

    Public Sub setCaptureSettings(ByVal autoName As String, ByVal autoNameCounter As Integer, ByVal capturePrimaryOnly As Boolean, ByVal doAutoName As Boolean, ByVal uploadImmediately As Boolean)
        callRoom("setCaptureSettings", autoName, autoNameCounter, capturePrimaryOnly, doAutoName, uploadImmediately)
    End Sub

    Public Sub announceFileUploaded(ByVal fileName As String, ByVal fileLength As Integer, ByVal isPrivate As Boolean)
        callRoom("announceFileUploaded", fileName, fileLength, isPrivate)
    End Sub

    Public Sub setRegionSettings(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
        callRoom("setRegionSettings", x, y, w, h)
    End Sub

    ''' <summary>
    ''' Booleans go as &lt;true/&gt; or &lt;false/&gt;, numbers as &lt;number&gt;, the rest as
    ''' escaped &lt;string&gt;.
    ''' </summary>
    Private Sub callRoom(ByVal name As String, ByVal ParamArray args() As Object)
        Dim request As String = "<invoke name=""" & name & """ returntype=""xml""><arguments>"
        For Each a As Object In args
            If TypeOf a Is Boolean Then
                request &= IIf(a, "<true/>", "<false/>")
            ElseIf TypeOf a Is Integer Or TypeOf a Is Long Then
                request &= "<number>" & a & "</number>"
            Else
                request &= "<string>" & Security.SecurityElement.Escape(CStr(a)) & "</string>"
            End If
        Next
        form1.projectorCommunicator.CallFunction(request & "</arguments></invoke>")
    End Sub
End Module
