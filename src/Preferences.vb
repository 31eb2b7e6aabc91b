''' <summary>
''' Holds program-wide settings as Shared fields, so no instance is ever created and any code can
''' read or change them directly. The fields are grouped into user and room identity, network
''' addresses, ports and retry limits, projector and capture region geometry, presentation options
''' such as pen colour, thickness and sound, and whiteboard auto-naming. Values last only as long as
''' the process and are shared by every caller, so a change made anywhere is seen everywhere. roomID
''' starts at 0. Every other field starts at its type default: zero, False or Nothing.
''' </summary>
Public Class Preferences
    Public Shared userNo As Long
    Public Shared roomName As String
    Public Shared roomID As Integer = 0
    Public Shared originIP As String
    Public Shared uploadServerIP As String
    Public Shared isOperator As Boolean
    'Projector Settings
    Public Shared ProjectorX As Integer
    Public Shared ProjectorY As Integer

    Public Shared regionMaxWidth As Integer
    Public Shared regionMaxHeight As Integer
    '=Network Adapters===================
    Public Shared imageQuality As Integer
    Public Shared minimizeConference As Boolean
    Public Shared useInternalProjector As Boolean 'variable to force the program to project using the internal projector
    Public Shared maxTryingToConnect As Long
    Public Shared tryingToConnectInterval As Long
    Public Shared listeningPort As Integer
    Public Shared securityPort As Integer
    '======================================
    '== Presentation Options =============
    Public Shared noSound As Boolean
    Public Shared removeWallPaper As Boolean
    Public Shared noPenOnProjectedArea As Boolean
    Public Shared hideOtherWindows As Boolean
    Public Shared ShowOnlyVisibleWindowsInList As Boolean
    Public Shared projectParentWindows As Boolean
    Public Shared useDriver As Boolean
    Public Shared bitsPerPixel As Integer
    Public Shared penColor As Integer
    Public Shared penThickness As Integer
    Public Shared RegionX As Integer
    Public Shared RegionY As Integer
    Public Shared RegionWidth As Integer
    Public Shared RegionHeight As Integer
    Public Shared disableAero As Boolean
    ''WHITEBOARD
    Public Shared autoName As String
    Public Shared autoNameCounter As Integer
    Public Shared capturePrimaryOnly As Boolean
    Public Shared doAutoName As Boolean
    Public Shared uploadImmediately As Boolean

End Class
