' Wraps a process so its text form is the process name, a dash, and its main window's title
' prefixed with an asterisk.
Imports System
Public Class MyProcInfo
    Public ProcInfo As Process
    Private Sub New()

    End Sub
    Public Sub New(ByVal objProcInfo As Process)
        ProcInfo = objProcInfo
    End Sub

    Public Overrides Function ToString() As String
        Dim hWnd As IntPtr = ProcInfo.MainWindowHandle
        ' This is a 255-character buffer that GetWindowText fills; Trim then removes the leftover
        ' padding.
        Dim Title As String = Space(255)
        GetWindowText(hWnd, Title, 255)
        Title = "*" & Trim(Title)
        Return (ProcInfo.ProcessName & "-" & Title)
    End Function
End Class
