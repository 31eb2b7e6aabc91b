Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents projectorTab As System.Windows.Forms.TabPage
    Friend WithEvents captorTab As System.Windows.Forms.TabPage
    Friend WithEvents stopProjectionButton As System.Windows.Forms.Button
    Friend WithEvents captureFullScreen As System.Windows.Forms.Button
    Friend WithEvents captureWand As System.Windows.Forms.PictureBox
    Friend WithEvents thumbnail As System.Windows.Forms.PictureBox
    Friend WithEvents penButton As System.Windows.Forms.Button
    Friend WithEvents uploadButton As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents projectRegionButton As System.Windows.Forms.Button
    Friend WithEvents projectFromListButton As System.Windows.Forms.Button
    Friend WithEvents mnuStop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents captureHelpButton As System.Windows.Forms.Button
    Friend WithEvents notifyIconMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents captureRegionButton As System.Windows.Forms.Button
    Friend WithEvents projectWand As System.Windows.Forms.PictureBox
    Friend WithEvents notifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents projectorHelpButton As System.Windows.Forms.Button
    Friend WithEvents privateCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents projectorCommunicator As AxShockwaveFlashObjects.AxShockwaveFlash
    Friend WithEvents settingsCaptButton As System.Windows.Forms.Button
    Friend WithEvents MonitorMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents captureFilename As System.Windows.Forms.TextBox
    Friend WithEvents projectFullScreenButton As System.Windows.Forms.Button
    Friend WithEvents ApplicationMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents notificationLabel As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainForm))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.projectorTab = New System.Windows.Forms.TabPage
        Me.projectorHelpButton = New System.Windows.Forms.Button
        Me.projectFullScreenButton = New System.Windows.Forms.Button
        Me.projectRegionButton = New System.Windows.Forms.Button
        Me.projectWand = New System.Windows.Forms.PictureBox
        Me.notificationLabel = New System.Windows.Forms.Label
        Me.stopProjectionButton = New System.Windows.Forms.Button
        Me.penButton = New System.Windows.Forms.Button
        Me.projectFromListButton = New System.Windows.Forms.Button
        Me.captorTab = New System.Windows.Forms.TabPage
        Me.captureFilename = New System.Windows.Forms.TextBox
        Me.captureHelpButton = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.settingsCaptButton = New System.Windows.Forms.Button
        Me.privateCheckbox = New System.Windows.Forms.CheckBox
        Me.uploadButton = New System.Windows.Forms.Button
        Me.thumbnail = New System.Windows.Forms.PictureBox
        Me.captureWand = New System.Windows.Forms.PictureBox
        Me.captureFullScreen = New System.Windows.Forms.Button
        Me.captureRegionButton = New System.Windows.Forms.Button
        Me.ApplicationMenu = New System.Windows.Forms.ContextMenu
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.projectorCommunicator = New AxShockwaveFlashObjects.AxShockwaveFlash
        Me.MonitorMenu = New System.Windows.Forms.ContextMenu
        Me.notifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.notifyIconMenu = New System.Windows.Forms.ContextMenu
        Me.mnuStop = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.TabControl1.SuspendLayout()
        Me.projectorTab.SuspendLayout()
        Me.captorTab.SuspendLayout()
        CType(Me.projectorCommunicator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.projectorTab)
        Me.TabControl1.Controls.Add(Me.captorTab)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(280, 97)
        Me.TabControl1.TabIndex = 14
        '
        'projectorTab
        '
        Me.projectorTab.BackColor = System.Drawing.SystemColors.ControlDark
        Me.projectorTab.Controls.Add(Me.projectorHelpButton)
        Me.projectorTab.Controls.Add(Me.projectFullScreenButton)
        Me.projectorTab.Controls.Add(Me.projectRegionButton)
        Me.projectorTab.Controls.Add(Me.projectWand)
        Me.projectorTab.Controls.Add(Me.notificationLabel)
        Me.projectorTab.Controls.Add(Me.stopProjectionButton)
        Me.projectorTab.Controls.Add(Me.penButton)
        Me.projectorTab.Controls.Add(Me.projectFromListButton)
        Me.projectorTab.Location = New System.Drawing.Point(4, 22)
        Me.projectorTab.Name = "projectorTab"
        Me.projectorTab.Size = New System.Drawing.Size(272, 71)
        Me.projectorTab.TabIndex = 0
        Me.projectorTab.Text = "Project Live Image"
        '
        'projectorHelpButton
        '
        Me.projectorHelpButton.BackColor = System.Drawing.Color.Silver
        Me.projectorHelpButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.projectorHelpButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.projectorHelpButton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.projectorHelpButton.Location = New System.Drawing.Point(246, 4)
        Me.projectorHelpButton.Name = "projectorHelpButton"
        Me.projectorHelpButton.Size = New System.Drawing.Size(24, 20)
        Me.projectorHelpButton.TabIndex = 25
        Me.projectorHelpButton.Text = "?"
        Me.ToolTip1.SetToolTip(Me.projectorHelpButton, "Help")
        '
        'projectFullScreenButton
        '
        Me.projectFullScreenButton.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.projectFullScreenButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.projectFullScreenButton.Image = CType(resources.GetObject("projectFullScreenButton.Image"), System.Drawing.Image)
        Me.projectFullScreenButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.projectFullScreenButton.Location = New System.Drawing.Point(40, 4)
        Me.projectFullScreenButton.Name = "projectFullScreenButton"
        Me.projectFullScreenButton.Size = New System.Drawing.Size(32, 32)
        Me.projectFullScreenButton.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.projectFullScreenButton, "Project Full Screen")
        Me.projectFullScreenButton.Visible = False
        '
        'projectRegionButton
        '
        Me.projectRegionButton.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.projectRegionButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.projectRegionButton.Image = CType(resources.GetObject("projectRegionButton.Image"), System.Drawing.Image)
        Me.projectRegionButton.Location = New System.Drawing.Point(4, 4)
        Me.projectRegionButton.Name = "projectRegionButton"
        Me.projectRegionButton.Size = New System.Drawing.Size(32, 32)
        Me.projectRegionButton.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.projectRegionButton, "Select a region to project")
        Me.projectRegionButton.Visible = False
        '
        'projectWand
        '
        Me.projectWand.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.projectWand.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.projectWand.Cursor = System.Windows.Forms.Cursors.Hand
        Me.projectWand.Image = CType(resources.GetObject("projectWand.Image"), System.Drawing.Image)
        Me.projectWand.Location = New System.Drawing.Point(75, 4)
        Me.projectWand.Name = "projectWand"
        Me.projectWand.Size = New System.Drawing.Size(32, 32)
        Me.projectWand.TabIndex = 14
        Me.projectWand.TabStop = False
        Me.ToolTip1.SetToolTip(Me.projectWand, "Drag and Drop on to a Window to Project")
        Me.projectWand.Visible = False
        '
        'notificationLabel
        '
        Me.notificationLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.notificationLabel.Location = New System.Drawing.Point(4, 48)
        Me.notificationLabel.Name = "notificationLabel"
        Me.notificationLabel.Size = New System.Drawing.Size(220, 20)
        Me.notificationLabel.TabIndex = 16
        Me.notificationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.notificationLabel.Visible = False
        '
        'stopProjectionButton
        '
        Me.stopProjectionButton.BackColor = System.Drawing.Color.Firebrick
        Me.stopProjectionButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.stopProjectionButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stopProjectionButton.ForeColor = System.Drawing.Color.White
        Me.stopProjectionButton.Location = New System.Drawing.Point(230, 48)
        Me.stopProjectionButton.Name = "stopProjectionButton"
        Me.stopProjectionButton.Size = New System.Drawing.Size(40, 20)
        Me.stopProjectionButton.TabIndex = 17
        Me.stopProjectionButton.Text = "STOP"
        Me.ToolTip1.SetToolTip(Me.stopProjectionButton, "Stop the projection")
        '
        'penButton
        '
        Me.penButton.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.penButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.penButton.Image = CType(resources.GetObject("penButton.Image"), System.Drawing.Image)
        Me.penButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.penButton.Location = New System.Drawing.Point(200, 4)
        Me.penButton.Name = "penButton"
        Me.penButton.Size = New System.Drawing.Size(23, 25)
        Me.penButton.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.penButton, "Draw on projected area")
        Me.penButton.Visible = False
        '
        'projectFromListButton
        '
        Me.projectFromListButton.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.projectFromListButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.projectFromListButton.Image = CType(resources.GetObject("projectFromListButton.Image"), System.Drawing.Image)
        Me.projectFromListButton.Location = New System.Drawing.Point(112, 4)
        Me.projectFromListButton.Name = "projectFromListButton"
        Me.projectFromListButton.Size = New System.Drawing.Size(32, 32)
        Me.projectFromListButton.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.projectFromListButton, "Project application from a list")
        Me.projectFromListButton.Visible = False
        '
        'captorTab
        '
        Me.captorTab.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.captorTab.Controls.Add(Me.captureFilename)
        Me.captorTab.Controls.Add(Me.captureHelpButton)
        Me.captorTab.Controls.Add(Me.Label1)
        Me.captorTab.Controls.Add(Me.settingsCaptButton)
        Me.captorTab.Controls.Add(Me.privateCheckbox)
        Me.captorTab.Controls.Add(Me.uploadButton)
        Me.captorTab.Controls.Add(Me.thumbnail)
        Me.captorTab.Controls.Add(Me.captureWand)
        Me.captorTab.Controls.Add(Me.captureFullScreen)
        Me.captorTab.Controls.Add(Me.captureRegionButton)
        Me.captorTab.Location = New System.Drawing.Point(4, 22)
        Me.captorTab.Name = "captorTab"
        Me.captorTab.Size = New System.Drawing.Size(272, 71)
        Me.captorTab.TabIndex = 1
        Me.captorTab.Text = "Capture Snapshots"
        '
        'captureFilename
        '
        Me.captureFilename.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.captureFilename.Location = New System.Drawing.Point(40, 40)
        Me.captureFilename.Name = "captureFilename"
        Me.captureFilename.Size = New System.Drawing.Size(68, 20)
        Me.captureFilename.TabIndex = 36
        Me.captureFilename.Text = ""
        '
        'captureHelpButton
        '
        Me.captureHelpButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.captureHelpButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.captureHelpButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.captureHelpButton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.captureHelpButton.Location = New System.Drawing.Point(246, 4)
        Me.captureHelpButton.Name = "captureHelpButton"
        Me.captureHelpButton.Size = New System.Drawing.Size(24, 20)
        Me.captureHelpButton.TabIndex = 35
        Me.captureHelpButton.Text = "?"
        Me.ToolTip1.SetToolTip(Me.captureHelpButton, "Help")
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(2, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 14)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "name:"
        '
        'settingsCaptButton
        '
        Me.settingsCaptButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.settingsCaptButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.settingsCaptButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.settingsCaptButton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.settingsCaptButton.Image = CType(resources.GetObject("settingsCaptButton.Image"), System.Drawing.Image)
        Me.settingsCaptButton.Location = New System.Drawing.Point(246, 26)
        Me.settingsCaptButton.Name = "settingsCaptButton"
        Me.settingsCaptButton.Size = New System.Drawing.Size(24, 20)
        Me.settingsCaptButton.TabIndex = 33
        Me.ToolTip1.SetToolTip(Me.settingsCaptButton, "Settings and Preferences")
        '
        'privateCheckbox
        '
        Me.privateCheckbox.ForeColor = System.Drawing.Color.Black
        Me.privateCheckbox.Location = New System.Drawing.Point(-10, 61)
        Me.privateCheckbox.Name = "privateCheckbox"
        Me.privateCheckbox.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.privateCheckbox.Size = New System.Drawing.Size(64, 21)
        Me.privateCheckbox.TabIndex = 31
        Me.privateCheckbox.Text = "private"
        Me.ToolTip1.SetToolTip(Me.privateCheckbox, "Upload as private only viewable by moderators")
        '
        'uploadButton
        '
        Me.uploadButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.uploadButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.uploadButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.uploadButton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.uploadButton.Location = New System.Drawing.Point(8, 82)
        Me.uploadButton.Name = "uploadButton"
        Me.uploadButton.Size = New System.Drawing.Size(96, 24)
        Me.uploadButton.TabIndex = 29
        Me.uploadButton.Text = "Upload"
        Me.ToolTip1.SetToolTip(Me.uploadButton, "Upload file to Shared Folder")
        '
        'thumbnail
        '
        Me.thumbnail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.thumbnail.Cursor = System.Windows.Forms.Cursors.Hand
        Me.thumbnail.Location = New System.Drawing.Point(112, 0)
        Me.thumbnail.Name = "thumbnail"
        Me.thumbnail.Size = New System.Drawing.Size(130, 112)
        Me.thumbnail.TabIndex = 27
        Me.thumbnail.TabStop = False
        Me.ToolTip1.SetToolTip(Me.thumbnail, "Click to see actual size image")
        Me.thumbnail.Visible = False
        '
        'captureWand
        '
        Me.captureWand.BackColor = System.Drawing.SystemColors.Highlight
        Me.captureWand.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.captureWand.Cursor = System.Windows.Forms.Cursors.Hand
        Me.captureWand.Image = CType(resources.GetObject("captureWand.Image"), System.Drawing.Image)
        Me.captureWand.Location = New System.Drawing.Point(76, 4)
        Me.captureWand.Name = "captureWand"
        Me.captureWand.Size = New System.Drawing.Size(32, 32)
        Me.captureWand.TabIndex = 26
        Me.captureWand.TabStop = False
        Me.ToolTip1.SetToolTip(Me.captureWand, "Drag and drop on a window to capture")
        '
        'captureFullScreen
        '
        Me.captureFullScreen.BackColor = System.Drawing.SystemColors.Highlight
        Me.captureFullScreen.Cursor = System.Windows.Forms.Cursors.Hand
        Me.captureFullScreen.Image = CType(resources.GetObject("captureFullScreen.Image"), System.Drawing.Image)
        Me.captureFullScreen.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.captureFullScreen.Location = New System.Drawing.Point(40, 4)
        Me.captureFullScreen.Name = "captureFullScreen"
        Me.captureFullScreen.Size = New System.Drawing.Size(32, 32)
        Me.captureFullScreen.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.captureFullScreen, "Capture entire screen")
        '
        'captureRegionButton
        '
        Me.captureRegionButton.BackColor = System.Drawing.SystemColors.Highlight
        Me.captureRegionButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.captureRegionButton.Image = CType(resources.GetObject("captureRegionButton.Image"), System.Drawing.Image)
        Me.captureRegionButton.Location = New System.Drawing.Point(4, 4)
        Me.captureRegionButton.Name = "captureRegionButton"
        Me.captureRegionButton.Size = New System.Drawing.Size(32, 32)
        Me.captureRegionButton.TabIndex = 22
        Me.ToolTip1.SetToolTip(Me.captureRegionButton, "Capture a region of screen")
        '
        'ToolTip1
        '
        Me.ToolTip1.ShowAlways = True
        '
        'projectorCommunicator
        '
        Me.projectorCommunicator.Enabled = True
        Me.projectorCommunicator.Location = New System.Drawing.Point(0, 96)
        Me.projectorCommunicator.Name = "projectorCommunicator"
        Me.projectorCommunicator.OcxState = CType(resources.GetObject("projectorCommunicator.OcxState"), System.Windows.Forms.AxHost.State)
        Me.projectorCommunicator.Size = New System.Drawing.Size(568, 248)
        Me.projectorCommunicator.TabIndex = 15
        Me.projectorCommunicator.Visible = False
        '
        'notifyIcon
        '
        Me.notifyIcon.ContextMenu = Me.notifyIconMenu
        Me.notifyIcon.Icon = CType(resources.GetObject("notifyIcon.Icon"), System.Drawing.Icon)
        Me.notifyIcon.Text = "dalraFen Projector"
        Me.notifyIcon.Visible = True
        '
        'notifyIconMenu
        '
        Me.notifyIconMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStop, Me.mnuExit})
        '
        'mnuStop
        '
        Me.mnuStop.Index = 0
        Me.mnuStop.Text = "Stop"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 1
        Me.mnuExit.Text = "Exit"
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(279, 94)
        Me.Controls.Add(Me.projectorCommunicator)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(-50000, -50000)
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Projector"
        Me.TopMost = True
        Me.TabControl1.ResumeLayout(False)
        Me.projectorTab.ResumeLayout(False)
        Me.captorTab.ResumeLayout(False)
        CType(Me.projectorCommunicator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
