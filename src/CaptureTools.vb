' Captures screen images into the shared bmp, shows a thumbnail preview on form1, and uploads the
' image as a JPEG. capturePointedWindow stores the window's bounds in selectedRegion, hides the
' form, and passes doCrop to designCaptureScreenReadyHandler before calling beginCaptureScreen.
' beginCaptureScreen saves the clipboard, sends Ctrl+PrintScreen, and schedules endCaptureScreen.
' endCaptureScreen takes the bitmap from the clipboard, restores the old contents, and calls
' raiseCaptureScreenReady, after which doCrop trims bmp to selectedRegion and calls
' imagePreviewShow. CapturePrimaryScreen fills bmp directly through GDI instead. uploadBmpToServer
' saves bmp to disk, posts it, and advances the auto-name counter on success.
Imports System.Drawing.Imaging
Imports System.Threading
Imports System.Net
Imports System.IO
Imports System.Text

Module CaptureTools
    ''' <summary>
    ''' Sequential ANSI layout for GetMonitorInfoA, with szDevice marshalled as a fixed 32-character
    ''' buffer inside the structure.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Public Structure MONITORINFOEX

        Public cbSize As Integer
        Public rcMonitor As RECT2
        Public rcWork As RECT2
        Public dwFlags As Integer
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=32)> _
        Public szDevice As String
    End Structure
    Public Enum SCREEN_SHOT_TYPE
        SCREEN_SHOT_ALL_MONITORS 'this is the default value
        SCREEN_SHOT_PRIMARY_MONITOR
        SCREEN_SHOT_REGION
        SCREEN_SHOT_WINDOW
    End Enum
    Private screenShotWidth As Integer 'size of the screenshot
    Public screenshotHeight As Integer
    ''' <summary>
    ''' The one image every path shares: CapturePrimaryScreen, endCaptureScreen and doCrop replace
    ''' it, and the preview and upload read it.
    ''' </summary>
    Public bmp As Bitmap
    Public fileName As String
    ''' <summary>
    ''' Bounds of the preview box that imagePreviewShow scales bmp into.
    ''' </summary>
    Private Const THUMBNAIL_MAX_WIDTH As Integer = 130
    Private Const THUMBNAIL_MAX_HEIGHT As Integer = 112
    Private imageData As IDataObject
    ''' <summary>
    ''' Holds the clipboard contents from before the key press, so that endCaptureScreen can put
    ''' them back.
    ''' </summary>
    Private oldImageData As IDataObject
    ''' <summary>
    ''' Screen width and height in pixels, set by CapturePrimaryScreen.
    ''' </summary>
    Private fw, fh As Integer


    Public Declare Function CreateDC Lib "gdi32" Alias "CreateDCA" (ByVal lpDriverName As String, ByVal lpDeviceName As String, ByVal lpOutput As String, ByVal lpInitData As String) As Integer
    Public Declare Function CreateCompatibleDC Lib "GDI32" (ByVal hDC As Integer) As Integer
    Public Declare Function CreateCompatibleBitmap Lib "GDI32" (ByVal hDC As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer
    Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, ByVal nIndex As Integer) As Integer
    Public Declare Function SelectObject Lib "GDI32" (ByVal hDC As Integer, ByVal hObject As Integer) As Integer
    Public Declare Function BitBlt Lib "GDI32" (ByVal srchDC As Integer, ByVal srcX As Integer, ByVal srcY As Integer, ByVal srcW As Integer, ByVal srcH As Integer, ByVal desthDC As Integer, ByVal destX As Integer, ByVal destY As Integer, ByVal op As Integer) As Integer
    Public Declare Function DeleteDC Lib "GDI32" (ByVal hDC As Integer) As Integer
    Public Declare Function DeleteObject Lib "GDI32" (ByVal hObj As Integer) As Integer
    Public Declare Function MonitorFromWindow Lib "user32.dll" (ByVal hwnd As Integer, ByVal dwFlags As Integer) As Integer
    Public Declare Function GetMonitorInfo Lib "user32.dll" Alias "GetMonitorInfoA" (ByVal hMonitor As Integer, ByRef lpmi As MONITORINFOEX) As Integer
    Public Declare Function MonitorFromPoint Lib "user32.dll" (ByVal x As Integer, ByVal y As Integer, ByVal dwFlags As Integer) As Integer

    ''' <summary>
    ''' The body is empty, so this returns Nothing; it only fills the callback argument of
    ''' GetThumbnailImage.
    ''' </summary>
    Public Function GetThumbnailImageAbort() As [Delegate]
    End Function

    Public Sub imagePreviewShow(ByVal worked As Boolean)
        Dim ratioX As Single
        Dim ratioY As Single
        Dim ratio As Single
        Dim imageWidth As Single
        Dim imageHeight As Single
        With bmp
            ' The smaller ratio keeps the aspect. For 1920x1080: ratioX = 130/1920 ≈ 0.0677 and
            ' ratioY = 112/1080 ≈ 0.1037, so ratio ≈ 0.0677 and the thumbnail is 130 x 73.
            ratioX = THUMBNAIL_MAX_WIDTH / .Width
            ratioY = THUMBNAIL_MAX_HEIGHT / .Height

            ratio = Math.Min(ratioX, ratioY)
            ' The cap at 1 stops small images from being enlarged. For 100x50 the ratios are 1.3
            ' and 2.24, so the image keeps its own size.
            ratio = Math.Min(1, ratio)
            imageWidth = bmp.Width * ratio
            imageHeight = bmp.Height * ratio
            form1.thumbnail.Image = bmp.GetThumbnailImage(imageWidth, imageHeight, GetThumbnailImageAbort(), IntPtr.Zero)
            form1.thumbnail.Width = imageWidth
            form1.thumbnail.Height = imageHeight
            form1.thumbnail.Visible = True
        End With
        resetUploadButton()
        ' With auto-naming the name is prefix plus counter, for example "shot" & 3 gives "shot3".
        ' Without it the box is cleared for the user to type a name.
        If Preferences.doAutoName Then
            form1.captureFilename.Text = Preferences.autoName & Preferences.autoNameCounter
            form1.uploadButton.Focus()
        Else
            form1.captureFilename.Text = ""
            form1.captureFilename.Focus()
        End If
        form1.Show()
        ' Uploading immediately happens only with auto-naming, because otherwise the filename box
        ' is still empty.
        If Preferences.doAutoName AndAlso Preferences.uploadImmediately Then form1.uploadButton_Click(Nothing, Nothing)

    End Sub

    Public Sub CapturePrimaryScreen()
        Dim screenDC As Integer
        Dim memoryDC As Integer
        Dim bHandle As Integer
        Dim pHandle As Integer
        screenDC = CreateDC("DISPLAY", "", "", "")
        memoryDC = CreateCompatibleDC(screenDC)

        fw = GetDeviceCaps(screenDC, 8)
        fh = GetDeviceCaps(screenDC, 10)
        bHandle = CreateCompatibleBitmap(screenDC, fw, fh)
        pHandle = SelectObject(memoryDC, bHandle)
        ' BitBlt takes the destination first: this copies fw by fh pixels from screenDC into the
        ' bitmap selected in memoryDC.
        BitBlt(memoryDC, 0, 0, fw, fh, screenDC, 0, 0, SRCCOPY)
        bHandle = SelectObject(memoryDC, pHandle)
        DeleteDC(screenDC)
        DeleteDC(memoryDC)
        ' FromHbitmap builds a GDI+ copy, which is why the GDI bitmap handle can be deleted right
        ' after.
        bmp = Image.FromHbitmap(New IntPtr(bHandle))
        DeleteObject(bHandle)


    End Sub

    ''' <summary>
    ''' Runs as the ready handler. It cuts selectedRegion out of the full capture: left 100, top 50,
    ''' right 500, bottom 350 gives a 400x300 image copied from (100,50).
    ''' </summary>
    Public Sub doCrop(ByVal worked As Boolean)

        Console.WriteLine("docrop")


        Dim x As Integer = selectedRegion.left
        Dim y As Integer = selectedRegion.top
        Dim cw As Integer = selectedRegion.right - selectedRegion.left
        Dim ch As Integer = selectedRegion.bottom - selectedRegion.top
        ' Any exception, such as a zero-size region that Bitmap rejects, ends the crop: bmp keeps
        ' the full capture, no preview appears, and the form comes back with the error.
        Try


            Dim sourceRect As Rectangle = New Rectangle(x, y, cw, ch)
            ' The crop keeps the pixel format of the capture.
            Dim cropped As Bitmap = New Bitmap(sourceRect.Width, sourceRect.Height, bmp.PixelFormat)
            Using g As Graphics = Graphics.FromImage(cropped)
                Dim destRect As Rectangle = New Rectangle(0, 0, cw, ch)
                ' sourceRect is the area read from bmp, and destRect is where it lands, at 0,0.
                g.DrawImage(bmp, destRect, sourceRect.X, sourceRect.Y, sourceRect.Width, sourceRect.Height, GraphicsUnit.Pixel)
            End Using
            bmp = cropped
            imagePreviewShow(True)
        Catch ex As Exception
            form1.Show()
            displayError(SnapshotError.ERROR_TYPE, SnapshotError.UNKNOWN)
        End Try
    End Sub

    Public Sub capturePointedWindow(ByVal worked As Boolean)

        ' The window's rectangle goes into selectedRegion, and the form is hidden so it stays out
        ' of the screenshot.
        GetWindowRect(pointedWindowHwnd, selectedRegion)
        form1.Hide()

        ' The handler is set before the capture starts, because the ready call comes later from
        ' endCaptureScreen.
        designCaptureScreenReadyHandler(AddressOf doCrop)
        If Not beginCaptureScreen() Then
            form1.Show()
            displayError(SnapshotError.ERROR_TYPE, SnapshotError.UNKNOWN)
        End If
    End Sub

    ''' <summary>
    ''' Returns False only if one of these steps throws; the image itself arrives later in
    ''' endCaptureScreen.
    ''' </summary>
    Public Function beginCaptureScreen() As Boolean
        Thread.Sleep(200) 'don't ask me why, but it works only if the window has disappeared. at least a few ms.
        Try
            oldImageData = Clipboard.GetDataObject
            SendKeys.Send("^{PRTSC}")
            ' DoEvents lets the queued keystroke be processed before the follow-up is scheduled.
            Application.DoEvents()
            ' endCaptureScreen is scheduled with a delay argument of 500 rather than called
            ' directly, so the print-screen has time to reach the clipboard.
            callLater(AddressOf endCaptureScreen, 500)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Sub endCaptureScreen(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        imageData = Clipboard.GetDataObject
        ' If there is no bitmap on the clipboard, bmp keeps its previous image and, as when the
        ' capture cannot start, the form comes back with the error instead of the ready event.
        Dim captured As Boolean = imageData.GetDataPresent(GetType(System.Drawing.Bitmap))
        If captured Then
            bmp = CType(imageData.GetData(GetType(System.Drawing.Bitmap)), System.Drawing.Bitmap)
        End If
        ' The captured image is replaced first. Errors while restoring the earlier contents are
        ' ignored, so the capture still ends below.
        Clipboard.SetDataObject(0)
        Try
            Clipboard.SetDataObject(oldImageData)
        Catch ex As Exception
        End Try
        If captured Then
            raiseCaptureScreenReady(True)
        Else
            form1.Show()
            displayError(SnapshotError.ERROR_TYPE, SnapshotError.UNKNOWN)
        End If
    End Sub

    Public Sub uploadBmpToServer()
        ' The text gets a .jpg suffix, so "shot3" becomes "shot3.jpg" under baseDir's snapshots
        ' folder. checkFolder is called on that folder before the file is written there.
        Dim uploadFileName As String = form1.captureFilename.Text + ".jpg"
        checkFolder("snapshots")
        Dim filePath As String = baseDir & "snapshots\" & uploadFileName
        ' FileMode.Create overwrites an earlier file of the same name.
        Using file As New FileStream(filePath, FileMode.Create)
            bmp.Save(file, ImageFormat.Jpeg)
        End Using
        ' The length is read after the Using block closes the stream, so the size is final.
        Dim fileLength As Integer = FileLen(filePath)
        'we can upload, we can upload!!!1111
        Dim MyWebClient As New WebClient
        Dim MyUrl As String
        MyUrl = "http://" & Preferences.uploadServerIP & "/sharedfolders/upload_file.php"
        Dim querystring As New System.Collections.Specialized.NameValueCollection
        querystring.Add("room", Preferences.roomID)
        querystring.Add("filename", uploadFileName)
        ' The room, the filename and a private flag of "1" or "0" travel in the query string,
        ' while the file is posted as the request body.
        querystring.Add("private", IIf(form1.privateCheckbox.Checked, "1", "0"))

        MyWebClient.QueryString = querystring

        Dim ResponseArray() As Byte
        ' UploadFile blocks until the server answers. A network failure throws out of this method,
        ' and only a reply that does not start with "1" takes the error path below.
        ResponseArray = MyWebClient.UploadFile(MyUrl, "POST", filePath)
        Console.WriteLine("Response Received.The contents of the file uploaded are: " & ControlChars.Cr & "{0}", Encoding.ASCII.GetString(ResponseArray))
        Dim result As String = System.Text.Encoding.ASCII.GetString(ResponseArray)
        ' Success means the reply starts with "1", for example "1" or "1 ok". A reply such as "0"
        ' or an empty reply shows the upload error.
        If result.StartsWith("1") Then
            'file was sent correctly
            setUploadProps("File Sent", Color.DarkGreen)
            addLog("file sent")
            ' The counter advances only after a successful auto-named upload, for example shot3 to
            ' shot4. setCaptureSettings then receives the new value.
            If Preferences.doAutoName Then Preferences.autoNameCounter = Preferences.autoNameCounter + 1
            announceFileUploaded(uploadFileName, fileLength, form1.privateCheckbox.Checked)
            setCaptureSettings(Preferences.autoName, Preferences.autoNameCounter, Preferences.capturePrimaryOnly, Preferences.doAutoName, Preferences.uploadImmediately)
        Else
            resetUploadButton()
            displayError(SnapshotError.ERROR_TYPE, SnapshotError.UPLOAD_IMAGE)
        End If


    End Sub


    Public Sub setUploadProps(ByVal txt As String, ByVal c As Color)
        form1.uploadButton.Text = txt
        form1.uploadButton.ForeColor = c
        ' Refresh repaints the button at once, so the new label shows even while the upload blocks
        ' the UI thread.
        form1.uploadButton.Refresh()
    End Sub
    Public Sub resetUploadButton()
        setUploadProps("Upload", Color.FromArgb(64, 64, 64))
        uploadingAvailable = True
    End Sub


    ''' <summary>
    ''' Starts as True, and resetUploadButton sets it back to True after each preview or failed
    ''' upload.
    ''' </summary>
    Public uploadingAvailable As Boolean = True
End Module
