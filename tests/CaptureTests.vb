Imports System.IO

''' <summary>
''' The capture tab. Ctrl+PrintScreen can't reach the X server, so each capture is a bitmap drawn here
''' and left in CaptureTools.bmp, which endCaptureScreen keeps when the clipboard has no image.
''' </summary>
Public Class CaptureTests
    Private Const UPLOADS As String = "/tmp/projector-tests-uploads"
    Private Shared serverStarted As Boolean

    Public Sub New()
        If Not serverStarted Then
            Room.startUploadServer(8089, UPLOADS)
            Room.startUploadServer(8090, "/dev/null/refused")
            serverStarted = True
        End If
        Room.idle()
        Room.onUi(Sub() Tools.form1.TabControl1.SelectedIndex = 1)
    End Sub

    ''' <summary>
    ''' A capture of this size: the screen in four coloured quarters.
    ''' </summary>
    Private Function screenshot(ByVal width As Integer, ByVal height As Integer) As Bitmap
        Dim shot As New Bitmap(width, height)
        Using g As Graphics = Graphics.FromImage(shot)
            g.Clear(Color.Red)
            g.FillRectangle(Brushes.Blue, width \ 2, 0, width, height)
            g.FillRectangle(Brushes.Yellow, 0, height \ 2, width \ 2, height)
        End Using
        Return shot
    End Function

    Private Sub capture(ByVal button As Button, ByVal shot As Bitmap)
        Room.onUi(Sub()
                      Tools.form1.thumbnail.Visible = False
                      CaptureTools.bmp = shot
                      button.PerformClick()
                  End Sub)
    End Sub

    Private Sub waitForThumbnail(ByVal width As Integer, ByVal height As Integer)
        Room.waitFor(Function() Tools.form1.Visible AndAlso Tools.form1.thumbnail.Visible AndAlso Tools.form1.thumbnail.Size = New Size(width, height))
    End Sub

    <Fact>
    Public Sub CaptureShowsAThumbnailThatOpensTheImageAtActualSize()
        Dim shot As Bitmap = screenshot(640, 480)
        capture(Tools.form1.captureFullScreen, shot)
        waitForThumbnail(130, 98)
        Dim thumbnail As Drawing.Point = Room.onUi(Function() Tools.form1.thumbnail.PointToScreen(New Drawing.Point(60, 40)))
        Room.xdotool("mousemove " & thumbnail.X & " " & thumbnail.Y & " click 1")
        Room.waitFor(Function() Application.OpenForms.OfType(Of ImagePreviewForm).Any(Function(f) f.Visible))
        Room.onUi(Sub()
                      Dim preview As ImagePreviewForm = Application.OpenForms.OfType(Of ImagePreviewForm).First()
                      Assert.Same(shot, preview.image.Image)
                      Assert.Equal(New Size(640, 480), preview.ClientSize)
                      preview.Close()
                  End Sub)
    End Sub

    <Fact>
    Public Sub CaptureRegionCropsTheDraggedRectangle()
        capture(Tools.form1.captureRegionButton, screenshot(1280, 1024))
        Room.waitFor(Function() Tools.myRegionSelector.Visible)
        Room.xdotool("mousemove 600 480 mousedown 1 mousemove 700 550 mousemove 800 580 mouseup 1")
        Room.waitFor(Function() CaptureTools.bmp.Size = New Size(200, 100))
        Assert.Equal(Color.Red.ToArgb(), CaptureTools.bmp.GetPixel(10, 10).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), CaptureTools.bmp.GetPixel(150, 10).ToArgb())
        Assert.Equal(Color.Yellow.ToArgb(), CaptureTools.bmp.GetPixel(10, 90).ToArgb())
        waitForThumbnail(130, 65)
    End Sub

    <Fact>
    Public Sub CaptureWandCropsThePointedWindow()
        Room.openWindow("Report", New Rectangle(560, 430, 300, 200))
        Room.onUi(Sub() CaptureTools.bmp = screenshot(1280, 1024))
        Room.dragWand(Tools.form1.captureWand, 700, 560)
        Dim r As ProjectionTools.RECT2
        Room.waitFor(Function() Tools.GetWindowRect(ProjectionTools.pointedWindowHwnd, r) <> 0 AndAlso
                         CaptureTools.bmp.Size = New Size(r.right - r.left, r.bottom - r.top))
        Assert.Equal(Color.Red.ToArgb(), CaptureTools.bmp.GetPixel(640 - r.left - 1, 512 - r.top - 1).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), CaptureTools.bmp.GetPixel(640 - r.left + 1, 512 - r.top - 1).ToArgb())
    End Sub

    <Fact>
    Public Sub UploadSendsTheNamedSnapshotAndTellsTheRoom()
        capture(Tools.form1.captureFullScreen, screenshot(640, 480))
        waitForThumbnail(130, 98)
        Dim mark As Integer = Room.mark()
        Room.onUi(Sub() Tools.form1.uploadButton.PerformClick())
        Assert.Equal("Upload", Room.onUi(Function() Tools.form1.uploadButton.Text))

        Dim counter As Integer = Preferences.autoNameCounter
        Room.onUi(Sub()
                      Tools.form1.captureFilename.Text = "notes"
                      Tools.form1.privateCheckbox.Checked = True
                      Tools.form1.uploadButton.PerformClick()
                  End Sub)
        Dim local As Long = New FileInfo(Tools.baseDir & "snapshots\notes.jpg").Length
        Assert.Contains("<string>notes.jpg</string><number>" & local & "</number><true/>", Room.waitForCall("announceFileUploaded", mark))
        Room.waitForCall("setCaptureSettings", mark)
        Assert.Equal(local, New FileInfo(UPLOADS & "/42/notes.jpg").Length)
        Assert.Equal("File Sent", Room.onUi(Function() Tools.form1.uploadButton.Text))
        Assert.Equal(counter, Preferences.autoNameCounter)
        Assert.Equal(1, Room.callsSince("announceFileUploaded", mark))
    End Sub

    <Fact>
    Public Sub ARefusedUploadResetsTheButtonAndReportsIt()
        Room.sendRoomSettings(True, True, uploadServer:="127.0.0.1:8090")
        capture(Tools.form1.captureFullScreen, screenshot(640, 480))
        waitForThumbnail(130, 98)
        Dim mark As Integer = Room.mark()
        Room.onUi(Sub()
                      Tools.form1.captureFilename.Text = "refused"
                      Tools.form1.uploadButton.PerformClick()
                  End Sub)
        Assert.Contains("<string>snapshot_error</string><string>UPLOAD_IMAGE</string>", Room.waitForCall("sendError", mark))
        Assert.Equal("Upload", Room.onUi(Function() Tools.form1.uploadButton.Text))
        Assert.True(CaptureTools.uploadingAvailable)
        Assert.Equal(0, Room.callsSince("announceFileUploaded", mark))
        Room.sendRoomSettings(True)
    End Sub

    <Fact>
    Public Sub AutoNamedCaptureIsUploadedAtOnceAndTheCounterMovesOn()
        Room.sendRoomSettings(True, autoName:="slide", doAutoName:=True, uploadImmediately:=True)
        Dim counter As Integer = Preferences.autoNameCounter
        Dim mark As Integer = Room.mark()
        capture(Tools.form1.captureFullScreen, screenshot(640, 480))
        Assert.Contains("<string>slide" & counter & ".jpg</string>", Room.waitForCall("announceFileUploaded", mark))
        Assert.Contains("<string>slide</string><number>" & counter + 1 & "</number>", Room.waitForCall("setCaptureSettings", mark))
        Assert.True(File.Exists(UPLOADS & "/42/slide" & counter & ".jpg"))
        Room.sendRoomSettings(True)
    End Sub
End Class
