' Stand-in for the error-report server behind errorsubmit.php, which can't be had here.
' Usage: mono ErrorServer.exe PORT FOLDER. It listens on PORT (reached as an HTTP proxy, so
' the address written in the library stays as it is), takes the file out of a multipart
' POST to .../error/errorsubmit.php, and when it is an error-reporting log (XML whose root is
' "errorreporting") saves it in FOLDER and replies "OK". Anything else gets another reply.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml.Linq

Module Program

    ' Latin-1 maps every byte to one character and back, so the body can be cut as text.
    Private ReadOnly Bytes As Encoding = Encoding.GetEncoding(28591)

    Sub Main(ByVal args As String())
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Dim reply As Byte() = Encoding.UTF8.GetBytes(Receive(ctx.Request, args(1)))
            ctx.Response.ContentLength64 = reply.Length
            ctx.Response.OutputStream.Write(reply, 0, reply.Length)
            ctx.Response.Close()
        Loop
    End Sub

    Private Function Receive(ByVal request As HttpListenerRequest, ByVal folder As String) As String
        If request.HttpMethod <> "POST" OrElse Not request.RawUrl.EndsWith("/error/errorsubmit.php") Then Return "Not found"
        Dim boundary As String = request.ContentType.Split({"boundary="}, StringSplitOptions.None).Last().Trim(""""c)
        Dim body As String
        Using reader As New StreamReader(request.InputStream, Bytes)
            body = reader.ReadToEnd()
        End Using

        For Each part As String In body.Split({"--" & boundary}, StringSplitOptions.None)
            Dim headerEnd As Integer = part.IndexOf(vbCrLf & vbCrLf)
            If headerEnd < 0 OrElse Not part.Substring(0, headerEnd).Contains("filename=") Then Continue For
            Dim file As Byte() = Bytes.GetBytes(part.Substring(headerEnd + 4, part.Length - headerEnd - 6))
            Try
                If XDocument.Load(New MemoryStream(file)).Root.Name.LocalName <> "errorreporting" Then Return "Not an error report"
            Catch ex As Exception
                Return "Not an error report"
            End Try
            Dim saved As String = Path.Combine(folder, Now.ToString("yyyyMMdd-HHmmss-fff") & ".log")
            IO.File.WriteAllBytes(saved, file)
            Console.WriteLine("Received " & saved)
            Return "OK"
        Next
        Return "No file"
    End Function

End Module
