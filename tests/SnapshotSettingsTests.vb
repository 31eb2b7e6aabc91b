''' <summary>
''' The snapshot settings dialog, opened from the capture tab's settings button.
''' </summary>
Public Class SnapshotSettingsTests
    ''' <summary>
    ''' xunit builds a new instance for each test, so the room is started again before every test.
    ''' </summary>
    Public Sub New()
        Room.start()
    End Sub

    ''' <summary>
    ''' Selects the second tab and clicks its settings button on the UI thread, then waits until the
    ''' dialog exists and is visible before reading the reference back on the UI thread.
    ''' </summary>
    Private Function openDialog() As SettingsCapt
        Room.onUi(Sub()
                      Tools.form1.TabControl1.SelectedIndex = 1
                      Tools.form1.settingsCaptButton.PerformClick()
                  End Sub)
        Room.waitFor(Function() Tools.mySettingsCapt IsNot Nothing AndAlso Tools.mySettingsCapt.Visible)
        Return Room.onUi(Function() Tools.mySettingsCapt)
    End Function

    <Fact>
    Public Sub OkWithAnAutoNameSavesAndTellsTheRoom()
        Dim dialog As SettingsCapt = openDialog()
        ' waitForCall is given this mark, so the check below concerns the setCaptureSettings call
        ' that the OK click produces.
        Dim mark As Integer = Room.mark()
        Room.onUi(Sub()
                      dialog.capturePrimaryOnly.Checked = False
                      dialog.doAutoName.Checked = True
                      dialog.autoName.Text = "slide"
                      dialog.uploadImmediately.Checked = True
                      dialog.okButton.PerformClick()
                  End Sub)
        Dim sent As String = Room.waitForCall("setCaptureSettings", mark)
        ' The expected message holds the name, then the counter read from Preferences when
        ' asserting, then false, true and true, which are the values set for the three boxes
        ' above.
        Assert.Contains("<string>slide</string><number>" & Preferences.autoNameCounter & "</number><false/><true/><true/>", sent)
        Assert.True(Preferences.doAutoName And Preferences.uploadImmediately)
        Assert.Equal("slide", Preferences.autoName)
        Assert.False(Room.onUi(Function() dialog.Visible))
        ' Auto-naming is switched off again through the same OK path, so doAutoName is not left on
        ' for later tests.
        Room.onUi(Sub()
                      dialog.doAutoName.Checked = False
                      dialog.okButton.PerformClick()
                  End Sub)
    End Sub

    <Fact>
    Public Sub OkWithAnEmptyAutoNameIsRefused()
        ' Seeds the saved auto name as "kept", which must survive the refused OK.
        Room.sendRoomSettings(True, True, "kept")
        Dim dialog As SettingsCapt = openDialog()
        Dim mark As Integer = Room.mark()
        Room.onUi(Sub()
                      dialog.doAutoName.Checked = True
                      dialog.autoName.Text = ""
                      dialog.okButton.PerformClick()
                  End Sub)
        ' With auto-naming checked and an empty name, OK reports AUTONAME_EMPTY through sendError
        ' instead of saving.
        Assert.Contains("<string>snapshot_error</string><string>AUTONAME_EMPTY</string>", Room.waitForCall("sendError", mark))
        Assert.Equal("kept", Preferences.autoName)
        Assert.False(Preferences.doAutoName)
        ' A refused OK leaves the dialog open, so it is cancelled below and the room settings are
        ' reset.
        Assert.True(Room.onUi(Function() dialog.Visible))
        Room.onUi(Sub() dialog.Button1.PerformClick())
        Room.sendRoomSettings(True)
    End Sub

    <Fact>
    Public Sub CancelKeepsTheOldValues()
        Room.sendRoomSettings(True, False, "kept")
        Dim dialog As SettingsCapt = openDialog()
        Room.onUi(Sub()
                      dialog.doAutoName.Checked = True
                      dialog.autoName.Text = "changed"
                      dialog.capturePrimaryOnly.Checked = True
                      ' Button1 is the cancel path: it hides the dialog and none of the edits
                      ' reach Preferences.
                      dialog.Button1.PerformClick()
                  End Sub)
        Assert.False(Room.onUi(Function() dialog.Visible))
        Assert.Equal("kept", Preferences.autoName)
        Assert.False(Preferences.doAutoName Or Preferences.capturePrimaryOnly)
        ' The single-argument form resets the room settings after the test, as the other tests
        ' that seed them do.
        Room.sendRoomSettings(True)
    End Sub
End Class
