' STAND-IN for opening an address with Windows' shell under Mono, whose Process.Start throws "Cannot
' find the specified file" for a web address even where xdg-open is on the PATH. Tools' unqualified
' Process finds this class in namespace Projector before the imported one: Start hands the address,
' quoted as one argument, to xdg-open, the desktop's opener. Every other member is the real Process.
Public Class Process
    Inherits Global.System.Diagnostics.Process

    Public Overloads Shared Function Start(ByVal fileName As String) As Global.System.Diagnostics.Process
        Return Global.System.Diagnostics.Process.Start(New ProcessStartInfo("xdg-open", """" & fileName & """") With {.UseShellExecute = False})
    End Function
End Class
