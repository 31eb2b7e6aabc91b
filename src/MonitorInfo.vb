' Pairs a screen with a numeric id so it can be offered as a labelled choice and passed to
' projectMonitor through onClick. A Nothing screen stands for both monitors.
Imports System
Imports System.Windows.Forms
Public Class MonitorInfo
    Public monitor As Screen
    Public id As Integer

    Public Sub New(ByRef m As Screen, ByVal i As Integer)
        monitor = m
        id = i
    End Sub
    Public Overrides Function ToString() As String
        Dim ans As String = ""
        If monitor Is Nothing Then
            ans = "Both Monitors"
        Else
            ' This logs on every ToString call, so repeated label requests add repeated entries.
            addLog("Found new display: " & Me.monitor.DeviceName)
            ans = "Monitor " & id
        End If
        Return ans
    End Function
    Public Sub onClick(ByVal sender As Object, ByVal e As EventArgs)
        projectMonitor(Me.monitor)
    End Sub
End Class
