''' <summary>A list of errors related to the Projector
''' </summary>
Public Class ProjectorNotification
    ''' <summary>Clear the notification area
    ''' </summary>
    Public Const CLEAR As String = "CLEAR"
    ''' <summary>Show a message in the notification area saying that you're connecting on a projector.
    ''' </summary>
    Public Const CONNECTING As String = "CONNECTING"
    ''' <summary>Clear the notification area and display a message saying that you're disconnecting from a projector.
    ''' </summary>
    Public Const STOPPING As String = "STOPPING"
    ''' <summary>Another admin has interrupted projection
    ''' </summary>
    Public Const PROJECTION_INTERRUPTED As String = "PROJECTION_INTERRUPTED"
    ''' <summary>Another admin wants to project, click to interrupt
    ''' </summary>
    Public Const ANOTHER_PRESENTER As String = "ANOTHER_PRESENTER"
    ''' <summary>another admin wants to project but clicking is disabled
    ''' </summary>
    Public Const PROJECTION_SUSPENDED As String = "PROJECTION_SUSPENDED"


    Public Const SHOWING_WINDOW As String = "SHOWING_WINDOW"

    Public Const PROJECTED_AREA_TITLE As String = "PROJECTED_AREA_TITLE"


    Public Const SOMEONE_STOPPED_PROJECTION As String = "SOMEONE_STOPPED_PROJECTION"
End Class

''' <summary>
''' The ERROR_TYPE string marks which set a code belongs to, "projector_error" here versus
''' "snapshot_error" in SnapshotError.
''' </summary>
Public Class ProjectorError
    ''' <summary>Used for configuring errors
    ''' </summary>
    Public Const ERROR_TYPE As String = "projector_error"

    ''' <summary>
    ''' Every value equals its constant's name, so a code read back as text matches its identifier
    ''' exactly.
    ''' </summary>
    Public Const CONFIRM_CLOSE As String = "CONFIRM_CLOSE"
    Public Const VS_CONNECTION_FAILED As String = "VS_CONNECTION_FAILED"
    Public Const OP_CONNECTION_FAILED As String = "OP_CONNECTION_FAILED"

End Class
