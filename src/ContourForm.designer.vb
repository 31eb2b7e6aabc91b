<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContourForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents penBox As System.Windows.Forms.Panel
    Friend WithEvents clearDrawingButton As System.Windows.Forms.Button
    Friend WithEvents thicknessPicker As System.Windows.Forms.NumericUpDown

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents penButton As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents colorPicker As System.Windows.Forms.Button
    Friend WithEvents dlgColorPicker As System.Windows.Forms.ColorDialog


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ContourForm))
        Me.penBox = New System.Windows.Forms.Panel
        Me.colorPicker = New System.Windows.Forms.Button
        Me.penButton = New System.Windows.Forms.Button
        Me.clearDrawingButton = New System.Windows.Forms.Button
        Me.thicknessPicker = New System.Windows.Forms.NumericUpDown
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.dlgColorPicker = New System.Windows.Forms.ColorDialog
        Me.penBox.SuspendLayout()
        CType(Me.thicknessPicker, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'penBox
        '
        Me.penBox.BackColor = System.Drawing.SystemColors.ControlDark
        Me.penBox.Controls.Add(Me.colorPicker)
        Me.penBox.Controls.Add(Me.penButton)
        Me.penBox.Controls.Add(Me.clearDrawingButton)
        Me.penBox.Controls.Add(Me.thicknessPicker)
        Me.penBox.Location = New System.Drawing.Point(6, 6)
        Me.penBox.Name = "penBox"
        Me.penBox.Size = New System.Drawing.Size(28, 21)
        Me.penBox.TabIndex = 25
        Me.penBox.Visible = False
        '
        'colorPicker
        '
        Me.colorPicker.BackColor = System.Drawing.Color.Red
        Me.colorPicker.Location = New System.Drawing.Point(30, 0)
        Me.colorPicker.Name = "colorPicker"
        Me.colorPicker.Size = New System.Drawing.Size(24, 24)
        Me.colorPicker.TabIndex = 23
        '
        'penButton
        '
        Me.penButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.penButton.Image = CType(resources.GetObject("penButton.Image"), System.Drawing.Image)
        Me.penButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.penButton.Location = New System.Drawing.Point(0, 0)
        Me.penButton.Name = "penButton"
        Me.penButton.Size = New System.Drawing.Size(28, 24)
        Me.penButton.TabIndex = 22
        Me.penButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolTip1.SetToolTip(Me.penButton, "Turn On/Off drawing")
        '
        'clearDrawingButton
        '
        Me.clearDrawingButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.clearDrawingButton.Image = CType(resources.GetObject("clearDrawingButton.Image"), System.Drawing.Image)
        Me.clearDrawingButton.Location = New System.Drawing.Point(90, 0)
        Me.clearDrawingButton.Name = "clearDrawingButton"
        Me.clearDrawingButton.Size = New System.Drawing.Size(32, 20)
        Me.clearDrawingButton.TabIndex = 21
        '
        'thicknessPicker
        '
        Me.thicknessPicker.Location = New System.Drawing.Point(56, 0)
        Me.thicknessPicker.Name = "thicknessPicker"
        Me.thicknessPicker.Size = New System.Drawing.Size(32, 20)
        Me.thicknessPicker.TabIndex = 0
        Me.thicknessPicker.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'dlgColorPicker
        '
        Me.dlgColorPicker.Color = System.Drawing.Color.Red
        '
        'ContourForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(128, 64)
        Me.Controls.Add(Me.penBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "ContourForm"
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.penBox.ResumeLayout(False)
        CType(Me.thicknessPicker, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
