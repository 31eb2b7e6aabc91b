''' <summary>
''' Loads the capture preferences into the form's controls when it opens, and on OK writes them back
''' to Preferences and passes them to FlashModule.setCaptureSettings. Button1 hides the form without
''' saving, and closing it clears mySettingsCapt.
''' </summary>
Public Class SettingsCapt


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Hide()
    End Sub

    Private Sub SettingsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        loadSettings()
    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        ' With auto-naming checked and an empty name, OK saves nothing and the form stays open;
        ' the error goes through Tools.displayError when useInternalProjector is set, otherwise
        ' through a message box.
        If doAutoName.Checked And autoName.Text = "" Then
            If Preferences.useInternalProjector Then
                Tools.displayError(SnapshotError.ERROR_TYPE, SnapshotError.AUTONAME_EMPTY)
            Else
                MsgBox("The Auto-name field cannot be empty with your selection.")
            End If
            Return
        End If

        saveSettings()
        Hide()
    End Sub

    Private Sub loadSettings()
        capturePrimaryOnly.Checked = Preferences.capturePrimaryOnly
        ' The controls are enabled only when doAutoName is true; when it is false they keep their
        ' designer state.
        If Preferences.doAutoName = True Then
            doAutoName.Checked = True
            autoName.Enabled = True
            uploadImmediately.Enabled = True
        End If
        autoName.Text = Preferences.autoName
        uploadImmediately.Checked = Preferences.uploadImmediately
    End Sub

    Private Sub saveSettings()
        Preferences.autoName = autoName.Text
        Preferences.capturePrimaryOnly = capturePrimaryOnly.Checked
        Preferences.doAutoName = doAutoName.Checked
        Preferences.uploadImmediately = uploadImmediately.Checked
        ' The counter comes straight from Preferences, since this form never edits it.
        FlashModule.setCaptureSettings(Preferences.autoName, Preferences.autoNameCounter, Preferences.capturePrimaryOnly, Preferences.doAutoName, Preferences.uploadImmediately)
    End Sub

    Private Sub doAutoName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles doAutoName.CheckedChanged
        autoName.Enabled = doAutoName.Checked
        uploadImmediately.Enabled = doAutoName.Checked
    End Sub

    Private Sub SettingsCapt_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing clears the shared mySettingsCapt reference to this form.
        mySettingsCapt = Nothing
    End Sub

End Class
