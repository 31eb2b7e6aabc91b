' STAND-IN for Windows' Ctrl+PrintScreen under Mono, whose SendKeys never leaves the process, so no
' screenshot reaches the clipboard. CaptureTools' unqualified SendKeys finds this class in namespace
' Projector before the imported one: "^{PRTSC}" copies the whole virtual screen as the X server shows
' it and puts it on the clipboard as a Bitmap, as Windows does; other keys go on to the real SendKeys.
Public Class SendKeys
    Public Shared Sub Send(ByVal keys As String)
        If keys <> "^{PRTSC}" Then
            Global.System.Windows.Forms.SendKeys.Send(keys)
            Return
        End If
        Application.DoEvents() ' windows uncovered by a hide repaint first, as Windows shows them
        Dim screen As Rectangle = SystemInformation.VirtualScreen
        Dim shot As New Bitmap(screen.Width, screen.Height)
        Using g As Graphics = Graphics.FromImage(shot)
            g.CopyFromScreen(screen.Location, Drawing.Point.Empty, screen.Size)
        End Using
        Clipboard.SetDataObject(shot)
    End Sub
End Class
