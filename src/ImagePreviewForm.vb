''' <summary>
''' Shows a capture at its actual size; a capture larger than the screen scrolls.
''' </summary>
Public Class ImagePreviewForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents image As PictureBox

    Public Sub New()
        MyBase.New()
        image = New PictureBox
        image.SizeMode = PictureBoxSizeMode.AutoSize
        Me.Controls.Add(image)
        Me.AutoScroll = True
        Me.Text = "Snapshot"
    End Sub

    Public Sub showImage(ByVal bmp As Bitmap)
        image.Image = bmp
        Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
        Me.ClientSize = New Size(Math.Min(bmp.Width, area.Width), Math.Min(bmp.Height, area.Height))
        Me.Show()
    End Sub
End Class
