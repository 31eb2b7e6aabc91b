' STAND-IN: the Flash Player ActiveX control and the room's movie can't be had here. This control
' "plays" the movie it is given: a text file with one ExternalInterface <invoke> line per room call,
' each raised as FlashCall in order on the UI thread; lines appended later are raised too.
' CallFunction prints each request to the room on its own line to standard output.
Imports System.IO
Imports System.Windows.Forms

Namespace AxShockwaveFlashObjects

    Public Class _IShockwaveFlashEvents_FlashCallEvent
        Public request As String

        Public Sub New(ByVal request As String)
            Me.request = request
        End Sub
    End Class

    Public Delegate Sub _IShockwaveFlashEvents_FlashCallEventHandler(ByVal sender As Object, ByVal e As _IShockwaveFlashEvents_FlashCallEvent)

    Public Class AxShockwaveFlash
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Public Event FlashCall As _IShockwaveFlashEvents_FlashCallEventHandler

        Public Property OcxState As AxHost.State
        Public Property FlashVars As String = ""

        Private moviePath As String
        ''' <summary>
        ''' Lines of the movie already raised; the timer raises each new complete line once.
        ''' </summary>
        Private linesPlayed As Integer = 0
        Private WithEvents player As Timer

        ''' <summary>
        ''' Setting the movie starts playing it from its first line.
        ''' </summary>
        Public Property Movie As String
            Get
                Return moviePath
            End Get
            Set(ByVal value As String)
                moviePath = value
                linesPlayed = 0
                If player Is Nothing Then
                    player = New Timer()
                    player.Interval = 100
                End If
                player.Start()
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ''' <summary>
        ''' A call to the room: printed as one line, with no answer.
        ''' </summary>
        Public Function CallFunction(ByVal request As String) As String
            Console.WriteLine(request.Replace(vbCr, "").Replace(vbLf, ""))
            Console.Out.Flush()
            Return ""
        End Function

        Private Sub player_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles player.Tick
            Dim lines As String()
            Try
                Using reader As New StreamReader(New FileStream(moviePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    lines = reader.ReadToEnd().Split(ControlChars.Lf)
                End Using
            Catch ex As IOException
                Return
            End Try
            ' The last piece is only complete once a newline follows it.
            player.Stop()
            Try
                While linesPlayed < lines.Length - 1
                    Dim line As String = lines(linesPlayed).Trim()
                    linesPlayed += 1
                    If line <> "" Then RaiseEvent FlashCall(Me, New _IShockwaveFlashEvents_FlashCallEvent(line))
                End While
            Finally
                If Not IsDisposed Then player.Start()
            End Try
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso player IsNot Nothing Then player.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
