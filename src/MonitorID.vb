' Turns a window into the outline of its id number. On each paint the digits are converted into a
' path, and that path becomes the window's region. Only the glyph shapes stay visible and receive
' mouse input.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Public Class MonitorID

    Public screen As System.Windows.Forms.Screen
    Public id As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim path As GraphicsPath = New GraphicsPath(FillMode.Alternate)
        Dim family As FontFamily = New FontFamily("Arial")
        Dim style As Integer = CInt(FontStyle.Bold)
        Dim size As Integer = 200
        Dim origin As Drawing.Point = New Drawing.Point(10, 10)
        Dim format As StringFormat = StringFormat.GenericDefault
        path.AddString(CStr(id), family, style, size, origin, format)
        ' The old region is kept so it is disposed only after the new one is assigned, which
        ' avoids the form ever holding a freed region.
        Dim oldRegion As Region = Me.Region
        Me.Region = New Region(path)
        If Not (oldRegion Is Nothing) Then oldRegion.Dispose()
        path.Dispose()
        family.Dispose()
    End Sub
End Class
