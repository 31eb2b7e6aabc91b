' Frames a target window with a colored rectangle by stretching this form around it, and hosts the
' pen controls that switch and configure drawing on the separate drawing form. resizeWindow and
' draw both give the form a border of thickness on every side plus a top strip of
' DRAWING_MENU_HEIGHT, then recreate formGraphics for the new size. resetPen chooses the frame
' color and clears the handles that draw compares against. The pen button flips the shared
' drawingMode flag and expands or collapses the tool box.
Imports AxShockwaveFlashObjects
Public Class ContourForm
    Dim myPen As Pen
    ''' <summary>
    ''' oldHwnd remembers a window seen once by draw, oldHwnd2 the window already framed; resetPen
    ''' sets both to a zero handle.
    ''' </summary>
    Dim oldHwnd, oldHwnd2 As IntPtr

    Public formGraphics As System.Drawing.Graphics

    Public Const thickness As Integer = 4
    Private Const halfThickness As Integer = 2

    Private drawing As Boolean = False
    Private oldX, oldY As Integer

    Private Sub ContourForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        colorPicker.BackColor = Color.FromArgb(Preferences.penColor)
        thicknessPicker.Value = Preferences.penThickness
        contourHwnd = Me.Handle ' means that this form will be ignored by window detection
        formGraphics = Me.CreateGraphics()
    End Sub
    
    ''' <summary>
    ''' Example: x=100, y=200, w=300, h=150 gives Left 96, Top 196 minus DRAWING_MENU_HEIGHT, Width
    ''' 308 and Height 158 plus DRAWING_MENU_HEIGHT.
    ''' </summary>
    Public Sub resizeWindow(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
        Me.Show()
        Me.Left = x - thickness
        Me.Top = y - DRAWING_MENU_HEIGHT - thickness ' nb: DRAWING_MENU_HEIGHT = height of form caption (when in normal screen size (unscaled when opening the form)) 
        Me.Width = w + thickness * 2
        Me.Height = h + thickness * 2 + DRAWING_MENU_HEIGHT

        ' The old graphics object belongs to the form before the move, so a new one is created for
        ' the resized form.
        formGraphics.Dispose()
        formGraphics = Me.CreateGraphics()
        addLog("Showing contourform at x:" & x & ", y:" & y & ", w:" & w & ", h:" & h)
    End Sub

    Public Sub reset()
        Me.Refresh() ' efface le dessin
        resetPen()
    End Sub

    Public Sub resetPen(Optional ByVal contourType As Single = CONTOUR_PROJECTING)
        ' Any contourType other than CONTOUR_SELECTING gives green.
        Dim penColor As System.Drawing.Color = IIf(contourType = CONTOUR_SELECTING, Color.Red, Color.Green)
        ' The previous pen is disposed before replacement so repeated resets don't leave pens
        ' behind.
        If Not (myPen Is Nothing) Then myPen.Dispose()
        myPen = New Pen(penColor, thickness)
        ' With both handles zeroed, the next draw treats any window as new, so framing needs two
        ' further calls.
        oldHwnd = New System.IntPtr
        oldHwnd2 = New System.IntPtr
    End Sub

    Public Sub hideNow()
        Me.Width = 0
        Me.Height = 0
        Me.Hide()
    End Sub

    ''' <summary>
    ''' A window is framed only on the second consecutive call pointing at it: the first stores it
    ''' in oldHwnd, the second clears, draws and copies it to oldHwnd2, and later calls for it
    ''' neither refresh nor redraw.
    ''' </summary>
    Public Sub draw()
        Dim wRect As New RECT2
        Dim x, y, w, h

        GetWindowRect(pointedWindowHwnd, wRect) ' nb:pointedWindowHwnd sera privati ou flash, mais il y en a meme.

        formGraphics.Dispose()
        formGraphics = Me.CreateGraphics()

        x = wRect.left
        y = wRect.top
        w = wRect.right - wRect.left
        h = wRect.bottom - wRect.top
        Me.Width = w + thickness * 2
        Me.Height = h + thickness * 2 + DRAWING_MENU_HEIGHT
        Me.Left = x - thickness
        Me.Top = y - thickness - DRAWING_MENU_HEIGHT
        ' A window already framed is not cleared, so its frame stays.
        If Not pointedWindowHwnd.Equals(oldHwnd2) Then Me.Refresh()

        If (pointedWindowHwnd.Equals(oldHwnd)) And (Not pointedWindowHwnd.Equals(oldHwnd2)) Then
            formGraphics.Clear(Me.TransparencyKey)
            ' Starting at halfThickness, a pen of width thickness centred on the line fills the
            ' border from the form edge; the top starts at 30.
            formGraphics.DrawRectangle(myPen, halfThickness, 30, w + thickness, h + thickness)
            oldHwnd2 = oldHwnd
        ElseIf Not pointedWindowHwnd.Equals(oldHwnd2) Then
            oldHwnd = pointedWindowHwnd
        End If
    End Sub

    Private Sub clearDrawingButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearDrawingButton.Click
        myDrawingForm.clear()
        myDrawingForm.Hide()
        myDrawingForm.Show()
    End Sub

    Private Sub thicknessPicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles thicknessPicker.ValueChanged
        If Not (myDrawingForm Is Nothing) Then
            myDrawingForm.setPenColorAndThickness() ' nb: this is the flash container
        End If
    End Sub

    Private Sub penButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles penButton.Click
        penButton_clicked()
    End Sub

    Public Sub penButton_clicked()
        ' drawingMode is shared with other code, so this toggle also changes behaviour outside
        ' this form.
        drawingMode = Not drawingMode

        If Preferences.noPenOnProjectedArea Then
            penBox.Visible = drawingMode ' draw the pen buttons...
        End If

        If drawingMode Then
            showDrawingToolsTemporarily()

            penButton.Image = penPic
            Tools.form1.penButton.Image = penPic ' but why not directly controlForm.penButton ?
            myDrawingForm.setPenOn()

        Else
            ' nettoyage à l'arrêt du dessin...
            Tools.form1.penButton.Image = noPenPic
            penButton.Image = noPenPic

            ' Leaving drawing mode collapses the tools and clears and hides the drawing form.
            showDrawingTools(False)
            myDrawingForm.clear()
            myDrawingForm.Hide()
        End If
    End Sub

    Public Sub showDrawingToolsTemporarily()
        showDrawingTools()
        ' removeDrawingTools runs later through callLater with 7000, collapsing the box again.
        callLater(AddressOf removeDrawingTools, 7000)
    End Sub

    Public Sub removeDrawingTools(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
        showDrawingTools(False)
    End Sub

    Private Sub showDrawingTools(Optional ByVal showIt As Boolean = True)
        ' 130 is the expanded width, 29 the collapsed width.
        penBox.Width = IIf(showIt, 130, 29)
        penBox.Refresh()
    End Sub

    Private Sub penButton_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles penButton.MouseHover
        If drawingMode Then showDrawingToolsTemporarily()
    End Sub

    Private Sub penBox_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles penBox.MouseHover
        showDrawingToolsTemporarily()
    End Sub
   
    Private Sub colorPicker_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles colorPicker.Click
        ' The color changes only when the dialog returns OK; the drawing form, if created, then
        ' rereads color and thickness.
        If dlgColorPicker.ShowDialog() = DialogResult.OK Then
            colorPicker.BackColor = dlgColorPicker.Color
            If Not (myDrawingForm Is Nothing) Then
                myDrawingForm.setPenColorAndThickness() ' this is the flash container
            End If
        End If
    End Sub

End Class
