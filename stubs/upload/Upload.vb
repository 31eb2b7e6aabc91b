' STAND-IN for the room's upload page http://<uploadServerIP>/sharedfolders/upload_file.php, which
' can't be had here: an HttpListener on 127.0.0.1 at the port in its first argument. It takes the
' multipart POST that WebClient.UploadFile sends, with room, filename and private in the query, saves
' the file in a folder per room under its second argument (default: uploads), and answers "1" when
' saved, an error text otherwise.
Imports System.IO
Imports System.Net
Imports System.Text

Module Upload
    Public Sub Main(ByVal args() As String)
        Dim folder As String = If(args.Length > 1, args(1), "uploads")
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/sharedfolders/")
        listener.Start()
        Console.WriteLine("upload stand-in listening on 127.0.0.1:" & args(0))
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Dim answer As String = receive(context.Request, folder)
            Console.WriteLine("upload " & context.Request.Url.Query & ": " & answer)
            Dim body() As Byte = Encoding.ASCII.GetBytes(answer)
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        End While
    End Sub

    Private Function receive(ByVal request As HttpListenerRequest, ByVal folder As String) As String
        Dim room As String = request.QueryString("room")
        Dim fileName As String = request.QueryString("filename")
        If Not request.Url.AbsolutePath.EndsWith("/upload_file.php") Then Return "0 no such page"
        If String.IsNullOrEmpty(room) Then Return "0 no room"
        If String.IsNullOrEmpty(fileName) Then Return "0 no filename"
        Dim content() As Byte = filePart(request)
        If content Is Nothing Then Return "0 no file part"
        Try
            Dim roomFolder As String = Path.Combine(folder, Path.GetFileName(room))
            Directory.CreateDirectory(roomFolder)
            File.WriteAllBytes(Path.Combine(roomFolder, Path.GetFileName(fileName)), content)
        Catch ex As IOException
            Return "0 could not save: " & ex.Message
        End Try
        Return "1"
    End Function

    ''' <summary>
    ''' The bytes of the part that carries a filename, between its blank line and the next boundary.
    ''' </summary>
    Private Function filePart(ByVal request As HttpListenerRequest) As Byte()
        Dim type As String = If(request.ContentType, "")
        Dim at As Integer = type.IndexOf("boundary=")
        If at < 0 Then Return Nothing
        Dim boundary() As Byte = Encoding.ASCII.GetBytes(vbCrLf & "--" & type.Substring(at + 9).Trim(""""c))
        Dim body As New MemoryStream()
        request.InputStream.CopyTo(body)
        Dim data() As Byte = body.ToArray()
        Dim text As String = Encoding.GetEncoding(28591).GetString(data)
        Dim header As Integer = text.IndexOf("filename=")
        If header < 0 Then Return Nothing
        Dim start As Integer = text.IndexOf(vbCrLf & vbCrLf, header)
        If start < 0 Then Return Nothing
        start += 4
        Dim finish As Integer = text.IndexOf(Encoding.ASCII.GetString(boundary), start)
        If finish < 0 Then Return Nothing
        Dim content(finish - start - 1) As Byte
        Array.Copy(data, start, content, 0, finish - start)
        Return content
    End Function
End Module
