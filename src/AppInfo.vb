''' <summary>
''' Holds a window handle with its title; the title is what toString shows, and onClick passes the
''' handle to form1.projectFromList.
''' </summary>
Public Class AppInfo
    Public hwnd As IntPtr
    Public title As String

    Private Sub New()
    End Sub

    Public Sub New(ByVal h As IntPtr, ByVal t As String)
        hwnd = h
        title = t
    End Sub

    Public Overrides Function toString() As String
        Return title
    End Function

    Public Sub onClick(ByVal sender As Object, ByVal e As EventArgs)
        form1.projectFromList(hwnd)
    End Sub
End Class
