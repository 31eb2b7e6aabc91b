Imports System.IO

''' <summary>
''' The Projector started as its own process with the room's command line, playing baseDir's movie.
''' </summary>
Public Class StartTests
    ''' <summary>
    ''' Writes an empty projector.swf so baseDir has a movie, then runs MainForm's assembly under
    ''' mono as its own process, with standard output redirected so the close message can be read
    ''' afterwards.
    ''' </summary>
    Private Function startProjector(ByVal ParamArray args() As String) As Diagnostics.Process
        File.WriteAllText(Tools.baseDir & "projector.swf", "")
        Dim exe As String = GetType(MainForm).Assembly.Location
        ' The executable and every argument are wrapped in quotes, so {"a b"} becomes "exe" "a b".
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' The "Error" box that the started Projector shows; closing it lets the Projector close.
    ''' </summary>
    Private Sub assertErrorThenClose(ByVal projector As Diagnostics.Process, ByVal timeoutMs As Integer)
        ' Polls every 100 ms for a window titled Error, failing if the deadline passes or the
        ' process exits first; the box is then closed with WM_CLOSE.
        Dim until As Date = Date.Now.AddMilliseconds(timeoutMs)
        While Not Room.shown(Tools.FindWindow(Nothing, "Error"))
            Assert.True(Date.Now < until And Not projector.HasExited, "No error was shown.")
            Threading.Thread.Sleep(100)
        End While
        Tools.PostMessage(Tools.FindWindow(Nothing, "Error"), Tools.WM_CLOSE, IntPtr.Zero, IntPtr.Zero)
        ' The process must exit within 10 s and must have written an onProjectorClosing invoke to
        ' its output, which ReadToEnd collects after the exit.
        Assert.True(projector.WaitForExit(10000), "The Projector did not close.")
        Assert.Contains("<invoke name=""onProjectorClosing""", projector.StandardOutput.ReadToEnd())
    End Sub

    <Fact>
    Public Sub WithoutAConnectionStringItErrorsAndCloses()
        Using projector As Diagnostics.Process = startProjector()
            assertErrorThenClose(projector, 5000)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutRoomSettingsTenSecondsAfterStartItErrorsAndCloses()
        Dim started As Date = Date.Now
        ' A connection string is given this time, so the error must come from room settings never
        ' arriving.
        Using projector As Diagnostics.Process = startProjector("x~!7~!rtmp://127.0.0.1/live~!127.0.0.1~!1935~!42")
            assertErrorThenClose(projector, 15000)
        End Using
        ' More than 10 s must have passed, so the error waited for the timeout instead of showing
        ' at once; the 15 s window leaves room for that wait plus startup.
        Assert.True(Date.Now - started > TimeSpan.FromSeconds(10))
    End Sub
End Class
