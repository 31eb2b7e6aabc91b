Imports System.IO

''' <summary>
''' The capture tab. Each capture takes a known picture that is shown on the screen, through the
''' Ctrl+PrintScreen stand-in.
''' </summary>
Public Class CaptureTests
    Private Const UPLOADS As String = "/tmp/projector-tests-uploads"
    ''' <summary>
    ''' A full-screen capture should come out at this size. The thumbnail waits rely on its 1.25
    ''' aspect ratio: 1280 × 1024 scales to 130 × 104.
    ''' </summary>
    Private Shared ReadOnly SCREEN As New Rectangle(0, 0, 1280, 1024)
    Private Shared serverStarted As Boolean

    Public Sub New()
        If Not serverStarted Then
            Room.startUploadServer(8089, UPLOADS)
            Room.startUploadServer(8090, "/dev/null/refused")
            serverStarted = True
        End If
        Room.idle()
        ' The capture tab is selected and the thumbnail hidden, so each test's wait for a visible
        ' thumbnail can only be met by its own capture.
        Room.onUi(Sub()
                      Tools.form1.TabControl1.SelectedIndex = 1
                      Tools.form1.thumbnail.Visible = False
                  End Sub)
    End Sub

    ''' <summary>
    ''' Shows a borderless window on top at these bounds, red with its right half blue and its bottom left
    ''' quarter yellow, starts the capture over it and closes it once the capture is ready.
    ''' </summary>
    Private Sub captureOver(ByVal bounds As Rectangle, ByVal start As Action, ByVal ready As Func(Of Boolean))
        ' The form is created on the UI thread through onUi, so it belongs to that thread, and
        ' showing or closing it later must go through onUi too.
        Dim picture As Form = Room.onUi(Function() New Form With {.FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.Manual,
                                                                  .Bounds = bounds, .TopMost = True, .BackColor = Color.Red})
        ' The blue fill starts at the middle and runs past the right edge, where it is clipped.
        ' The yellow fill covers only the bottom-left quarter, so the picture's top-left stays
        ' red.
        AddHandler picture.Paint, Sub(sender, e)
                                      e.Graphics.FillRectangle(Brushes.Blue, bounds.Width \ 2, 0, bounds.Width, bounds.Height)
                                      e.Graphics.FillRectangle(Brushes.Yellow, 0, bounds.Height \ 2, bounds.Width \ 2, bounds.Height)
                                  End Sub
        Room.onUi(Sub() picture.Show())
        ' Gives the window time to appear and paint before the capture copies the screen.
        Threading.Thread.Sleep(500)
        Try
            start()
            Room.waitFor(ready)
        Finally
            ' Closing in Finally keeps the window from covering the screen for later tests, even
            ' when the wait fails.
            Room.onUi(Sub() picture.Close())
        End Try
    End Sub

    Private Sub assertPicture(ByVal shot As Bitmap)
        ' Checking one point in each coloured area shows that the bitmap holds the picture the
        ' right way round and uncropped.
        Assert.Equal(Color.Red.ToArgb(), shot.GetPixel(10, 10).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), shot.GetPixel(shot.Width - 10, 10).ToArgb())
        Assert.Equal(Color.Yellow.ToArgb(), shot.GetPixel(10, shot.Height - 10).ToArgb())
    End Sub

    ''' <summary>
    ''' Clicks the full-screen capture over the picture on the whole screen and waits for the thumbnail.
    ''' </summary>
    Private Sub captureFullScreen()
        captureOver(SCREEN, Sub() Room.onUi(Sub() Tools.form1.captureFullScreen.PerformClick()),
                    Function() Tools.form1.Visible AndAlso Tools.form1.thumbnail.Visible AndAlso Tools.form1.thumbnail.Size = New Size(130, 104))
    End Sub

    <Fact>
    Public Sub CaptureShowsAThumbnailThatOpensTheImageAtActualSize()
        captureFullScreen()
        Room.onUi(Sub() assertPicture(CaptureTools.bmp))
        ' (60, 40) lies inside the thumbnail, so xdotool's real click reaches its click handling.
        Dim thumbnail As Drawing.Point = Room.onUi(Function() Tools.form1.thumbnail.PointToScreen(New Drawing.Point(60, 40)))
        Room.xdotool("mousemove " & thumbnail.X & " " & thumbnail.Y & " click 1")
        Room.waitFor(Function() Application.OpenForms.OfType(Of ImagePreviewForm).Any(Function(f) f.Visible))
        Room.onUi(Sub()
                      Dim preview As ImagePreviewForm = Application.OpenForms.OfType(Of ImagePreviewForm).First()
                      Assert.Same(CaptureTools.bmp, preview.image.Image)
                      ' The preview's PictureBox sizes itself to its image, so a 1280 × 1024 size
                      ' means the capture is shown unscaled.
                      Assert.Equal(SCREEN.Size, preview.image.Size)
                      preview.Close()
                  End Sub)
    End Sub

    <Fact>
    Public Sub ACaptureThatFindsNoPictureOnTheClipboardReportsIt()
        Room.sendRoomSettings(True, True)
        Dim mark As Integer = Room.mark()
        Room.onUi(Sub()
                      Tools.form1.captureFullScreen.PerformClick()
                      ' Text copied while the capture waits takes the picture's place.
                      Projector.Clipboard.SetDataObject("notes")
                  End Sub)
        ' With no bitmap on the clipboard, the capture reports snapshot_error with the UNKNOWN
        ' type.
        Assert.Contains("<string>snapshot_error</string><string>UNKNOWN</string>", Room.waitForCall("sendError", mark))
        Room.waitFor(Function() Tools.form1.Visible)
        ' A failed capture leaves the thumbnail hidden, as the constructor set it.
        Assert.False(Room.onUi(Function() Tools.form1.thumbnail.Visible))
        Room.sendRoomSettings(True)
    End Sub

    <Fact>
    Public Sub CaptureRegionCropsTheDraggedRectangle()
        captureOver(SCREEN, Sub() Room.onUi(Sub() Tools.form1.captureRegionButton.PerformClick()), Function() Tools.myRegionSelector.Visible)
        ' The drag runs from (600, 480) to (800, 580), a 200 × 100 rectangle. Its (10, 10) is
        ' screen (610, 490), which is red. Its (150, 10) is (750, 490), right of the middle at
        ' 640, so blue. Its (10, 90) is (610, 570), below 512 and left of 640, so yellow.
        Room.xdotool("mousemove 600 480 mousedown 1 mousemove 700 550 mousemove 800 580 mouseup 1")
        Room.waitFor(Function() CaptureTools.bmp.Size = New Size(200, 100))
        Assert.Equal(Color.Red.ToArgb(), CaptureTools.bmp.GetPixel(10, 10).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), CaptureTools.bmp.GetPixel(150, 10).ToArgb())
        Assert.Equal(Color.Yellow.ToArgb(), CaptureTools.bmp.GetPixel(10, 90).ToArgb())
        ' Scaled to a width of 130, the 200 × 100 crop becomes 130 × 65.
        Room.waitFor(Function() Tools.form1.Visible AndAlso Tools.form1.thumbnail.Size = New Size(130, 65))
    End Sub

    <Fact>
    Public Sub CaptureWandCropsThePointedWindow()
        ' The wand is dropped at (700, 560), inside the 300 × 200 window at (560, 430), so the
        ' crop should match that window's size.
        captureOver(New Rectangle(560, 430, 300, 200), Sub() Room.dragWand(Tools.form1.captureWand, 700, 560),
                    Function() CaptureTools.bmp IsNot Nothing AndAlso CaptureTools.bmp.Size = New Size(300, 200))
        Room.onUi(Sub() assertPicture(CaptureTools.bmp))
    End Sub

    <Fact>
    Public Sub UploadSendsTheNamedSnapshotAndTellsTheRoom()
        captureFullScreen()
        Dim mark As Integer = Room.mark()
        Room.onUi(Sub() Tools.form1.uploadButton.PerformClick())
        Assert.Equal("Upload", Room.onUi(Function() Tools.form1.uploadButton.Text))

        Dim counter As Integer = Preferences.autoNameCounter
        Room.onUi(Sub()
                      Tools.form1.captureFilename.Text = "notes"
                      Tools.form1.privateCheckbox.Checked = True
                      Tools.form1.uploadButton.PerformClick()
                  End Sub)
        ' The local file's length must match both the length announced to the room and the length
        ' of the uploaded copy, which shows the whole file arrived.
        Dim local As Long = New FileInfo(Tools.baseDir & "snapshots\notes.jpg").Length
        ' callRoom writes Booleans as empty elements, so the checked private box arrives as
        ' <true/>.
        Assert.Contains("<string>notes.jpg</string><number>" & local & "</number><true/>", Room.waitForCall("announceFileUploaded", mark))
        Room.waitForCall("setCaptureSettings", mark)
        Assert.Equal(local, New FileInfo(UPLOADS & "/42/notes.jpg").Length)
        Using saved As New Bitmap(UPLOADS & "/42/notes.jpg")
            Assert.Equal(SCREEN.Size, saved.Size)
        End Using
        Assert.Equal("File Sent", Room.onUi(Function() Tools.form1.uploadButton.Text))
        Assert.Equal(counter, Preferences.autoNameCounter)
        ' Exactly one announcement, so the upload is not reported twice.
        Assert.Equal(1, Room.callsSince("announceFileUploaded", mark))
    End Sub

    <Fact>
    Public Sub ARefusedUploadResetsTheButtonAndReportsIt()
        Room.sendRoomSettings(True, True, uploadServer:="127.0.0.1:8090")
        captureFullScreen()
        Dim mark As Integer = Room.mark()
        Room.onUi(Sub()
                      Tools.form1.captureFilename.Text = "refused"
                      Tools.form1.uploadButton.PerformClick()
                  End Sub)
        Assert.Contains("<string>snapshot_error</string><string>UPLOAD_IMAGE</string>", Room.waitForCall("sendError", mark))
        Assert.Equal("Upload", Room.onUi(Function() Tools.form1.uploadButton.Text))
        ' After a refusal, uploading is available again, so the presenter can retry.
        Assert.True(CaptureTools.uploadingAvailable)
        Assert.Equal(0, Room.callsSince("announceFileUploaded", mark))
        Room.sendRoomSettings(True)
    End Sub

    <Fact>
    Public Sub AutoNamedCaptureIsUploadedAtOnceAndTheCounterMovesOn()
        Room.sendRoomSettings(True, autoName:="slide", doAutoName:=True, uploadImmediately:=True)
        Dim counter As Integer = Preferences.autoNameCounter
        Dim mark As Integer = Room.mark()
        captureFullScreen()
        ' With counter N, the capture is named slideN.jpg, and the room is then told to go on from
        ' N + 1. For example, counter 3 gives slide3.jpg and then setCaptureSettings("slide", 4).
        Assert.Contains("<string>slide" & counter & ".jpg</string>", Room.waitForCall("announceFileUploaded", mark))
        Assert.Contains("<string>slide</string><number>" & counter + 1 & "</number>", Room.waitForCall("setCaptureSettings", mark))
        Assert.True(File.Exists(UPLOADS & "/42/slide" & counter & ".jpg"))
        Room.sendRoomSettings(True)
    End Sub
End Class
