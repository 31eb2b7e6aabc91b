''' <summary>
''' A top-most form over the projected region on which the presenter draws with the mouse. Its
''' background is the transparency key, so only the strokes show.
''' </summary>
Public Class DrawingForm
    Inherits System.Windows.Forms.Form

    Private myPen As Pen
    ''' <summary>
    ''' The strokes, kept as a picture of the form's size so a repaint draws them again.
    ''' </summary>
    Private canvas As Bitmap
    Private lastPoint As Drawing.Point

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.StartPosition = FormStartPosition.Manual
        Me.BackColor = Color.FromArgb(0, 64, 0)
        Me.TransparencyKey = Me.BackColor
        Me.Cursor = Cursors.Cross
        Me.Text = "Drawing"
        myPen = New Pen(Color.Red, 2)
    End Sub

    ''' <summary>
    ''' Covers the projected region (selectedRegion) and shows, with the contour's pen.
    ''' </summary>
    Public Sub setPenOn()
        Me.Show()
        Me.Bounds = Rectangle.FromLTRB(selectedRegion.left, selectedRegion.top, selectedRegion.right, selectedRegion.bottom)
        setPenColorAndThickness()
        clear()
    End Sub

    ''' <summary>
    ''' The pen follows the projecting contour's colour and thickness pickers.
    ''' </summary>
    Public Sub setPenColorAndThickness()
        myPen = New Pen(myProjectingContourForm.colorPicker.BackColor, CSng(myProjectingContourForm.thicknessPicker.Value))
        myPen.StartCap = Drawing2D.LineCap.Round
        myPen.EndCap = Drawing2D.LineCap.Round
    End Sub

    ''' <summary>
    ''' Erases every stroke.
    ''' </summary>
    Public Sub clear()
        If canvas IsNot Nothing Then canvas.Dispose()
        canvas = New Bitmap(Math.Max(1, Me.Width), Math.Max(1, Me.Height))
        Using g As Graphics = Graphics.FromImage(canvas)
            g.Clear(Me.TransparencyKey)
        End Using
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        lastPoint = e.Location
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left And canvas IsNot Nothing Then
            Using g As Graphics = Graphics.FromImage(canvas)
                g.DrawLine(myPen, lastPoint, e.Location)
            End Using
            lastPoint = e.Location
            Me.Invalidate()
        End If
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If canvas IsNot Nothing Then e.Graphics.DrawImageUnscaled(canvas, 0, 0)
        MyBase.OnPaint(e)
    End Sub
End Class
