' STAND-IN for Microsoft.VisualBasic's Shell under Mono, which can't find baseDir's backslash path.
' The project's unqualified Shell call finds this module in namespace Projector before the imported
' Interaction.Shell: the path is mapped and the call handed on to the real Shell.
Module ShellStandIn
    Public Function Shell(ByVal PathName As String, Optional ByVal Style As AppWinStyle = AppWinStyle.MinimizedFocus, Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1) As Integer
        Return Interaction.Shell(PathName.Replace("\", "/"), Style, Wait, Timeout)
    End Function
End Module
