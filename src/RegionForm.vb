' Lets the user size and place a window over the screen area to project. When Project is clicked,
' the form's bounds become the shared selectedRegion and the saved region preferences. The form
' then hides, and projectRegion starts the projection from that rectangle. Load applies the size
' limits, and each resize refreshes the title with the current size.
Imports System.Runtime.InteropServices


Public Class RegionForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim title As String = "Select Region"


    Private Sub RegionForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.MaximumSize = New Size(Preferences.regionMaxWidth, Preferences.regionMaxHeight)
        Me.MinimumSize = New Size(300, 250)
        RegionForm_setTitle(sender, e)
    End Sub

    Private Sub RegionForm_setTitle(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        Me.Text = title & " (" & Me.Width & " x " & Me.Height & ")"
    End Sub

    Private Sub btnProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProject.Click
        selectedRegion.left = Me.Left
        selectedRegion.top = Me.Top
        ' Right and bottom are outer edges: Left 100 and Width 400 give right 500, so
        ' projectRegion gets the width back as right minus left.
        selectedRegion.right = Me.Left + Me.Width
        selectedRegion.bottom = Me.Top + Me.Height
        setRegionSettings(Me.Left, Me.Top, Me.Width, Me.Height)

        '_ Saves region size in case we want to project again. _

        Preferences.RegionX = Me.Left
        Preferences.RegionY = Me.Top
        Preferences.RegionWidth = Me.Width
        Preferences.RegionHeight = Me.Height

        Me.Hide()
        projectRegion(True)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

    Private Sub RegionForm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        frmRegion = Nothing
    End Sub


End Class
