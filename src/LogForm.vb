''' <summary>
''' Shows the log; Tools.addLog puts each new line at the top of output.
''' </summary>
Public Class LogForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents output As TextBox

    Public Sub New()
        MyBase.New()
        output = New TextBox
        output.Multiline = True
        output.ScrollBars = ScrollBars.Vertical
        output.ReadOnly = True
        output.Dock = DockStyle.Fill
        Me.Controls.Add(output)
        Me.ClientSize = New Size(480, 320)
        Me.Text = "Projector Log"
    End Sub
End Class
