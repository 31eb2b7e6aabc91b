Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Media
Public Class RegionSelector
    Public myPen As Pen
    Private drawing As Boolean = False
    Public thickness As Single = 3
    ''' <summary>
    ''' X0,Y0 is the drag anchor; X1,Y1 and X2,Y2 are always the top-left and bottom-right corners.
    ''' </summary>
    Dim X0, Y0, X1, Y1, X2, Y2 As Integer
    Dim entireDesktopWidth As Integer, entireDesktopHeight As Integer


    Dim curCursor As Cursor

    Dim drawingGraphics As Graphics
    Dim selectedArea As ProjectionTools.RECT2

    Private Sub RegionSelector_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Console.WriteLine("show")
        Me.Cursor = Cursors.Cross
    End Sub

    Public Sub init()
        myPen = New Pen(Color.Red, thickness)
        Dim desktopRect As New ProjectionTools.RECT2
        GetWindowRect(desktopHwnd, desktopRect)
        ' Right and bottom serve as width and height, which holds when the desktop rectangle
        ' starts at 0,0.
        entireDesktopWidth = desktopRect.right
        entireDesktopHeight = desktopRect.bottom
    End Sub

    Public Sub startSelection(ByVal worked As Boolean)
        image.Image = bmp
        ' The overlay matches bmp in size and sits at 0,0, so image coordinates equal coordinates
        ' within the capture.
        Me.Width = bmp.Width
        Me.Height = bmp.Height
        image.Width = Me.Width
        image.Height = Me.Height
        Me.Top = 0
        Me.Left = 0
        Me.Show()
    End Sub

    ''' <summary>
    ''' With anchor 100,50 and mouse 40,80 this gives X1=40, X2=100, Y1=50, Y2=80.
    ''' </summary>
    Private Sub calculateCoordinates(ByVal x As Single, ByVal y As Single)
        ' First let's deal with X
        If (x < X0) Then
            X1 = CInt(x)
            X2 = X0
        Else
            X1 = X0
            X2 = CInt(x)
        End If

        ' Let's deal with Y 
        If (y < Y0) Then
            Y1 = CInt(y)
            Y2 = Y0
        Else
            Y1 = Y0
            Y2 = CInt(y)
        End If

    End Sub

    Private Sub image_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles image.MouseDown
        If Not drawing Then
            drawing = True
            ' X0 is set only here at the beginning, the others always follow
            X0 = e.X
            Y0 = e.Y
        End If
    End Sub

    Private Sub image_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles image.MouseMove
        'If it's between first down and up we have to DrawIt
        If drawing Then

            ' Invalidate from last coordinate and redraw.
            image.Invalidate(Rectangle.FromLTRB(CInt(X1 - thickness), CInt(Y1 - thickness), CInt(X2 + thickness), CInt(Y2 + thickness)))
            ' The erased area is widened by the pen thickness and painted at once, so the old
            ' rectangle is gone before the new one is drawn.
            image.Update()
            ' Set your current X1, Y1, X2, Y2
            calculateCoordinates(e.X, e.Y)

            ' Draw the selection rectangle.
            Using g As Graphics = image.CreateGraphics
                g.DrawRectangle(myPen, Rectangle.FromLTRB(X1, Y1, X2, Y2))
            End Using
        End If

    End Sub

    Private Sub image_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles image.MouseUp
        ' The overlay is hidden before the event is raised, so it is gone when the region is used.
        Hide()
        ' when mouse up, we're no longer drawing
        drawing = False

        ' This triggers a repaint that erases the drawn rectangle.
        image.Refresh()

        ' Set your current X1, Y1, X2, Y2
        calculateCoordinates(e.X, e.Y)

        selectedRegion.left = X1
        selectedRegion.top = Y1
        selectedRegion.right = X2
        selectedRegion.bottom = Y2
        PrEvents.raiseCaptureRegionReady(True)
    End Sub
End Class
