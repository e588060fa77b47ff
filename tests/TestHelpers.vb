Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests run one at a time, because they share modGlobal.ErrorReporting, one log file and the
''' process-wide proxy that UploadServer sets.
''' </summary>
Module TestHelpers

    ''' <summary>A reporter with no log on disk; it is modGlobal.ErrorReporting.</summary>
    Function NewReporter() As ErrorReporting
        Dim er As New ErrorReporting(Nothing)
        ' All reporters use the same log path, so deleting it removes whatever an earlier test
        ' left behind.
        er.Delete()
        Return er
    End Function

    Function LogPath(ByVal er As ErrorReporting) As String
        ' The log is Errors.Log in the roaming folder that the default member builds from the
        ' running application's path, company and product.
        Return Path.Combine(er(Application.ExecutablePath, Application.CompanyName, Application.ProductName), "Errors.Log")
    End Function

    Function LogElement(ByVal er As ErrorReporting, ByVal name As String) As String
        Return XDocument.Load(LogPath(er)).Root.Element(name).Value
    End Function

    Function NewTempDir() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    Sub WaitFor(ByVal done As Func(Of Boolean))
        ' WaitFor gives up silently after 15 seconds, and the assertion that follows then fails.
        Dim until As Date = Now.AddSeconds(15)
        Do Until done() OrElse Now > until
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>Hands each modal dialog that opens to answer once, while the timer lives.</summary>
    Function AnswerDialogs(ByVal answer As Action(Of Form)) As Timer
        Dim answered As New List(Of Form)
        ' This Timer raises Tick from the message loop, including the loop a modal dialog runs, so
        ' answers run on the UI thread while ShowDialog blocks the test.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               ' The open forms are copied first, because answering a dialog
                               ' closes it and changes OpenForms.
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   ' Modal skips the non-modal host, and the answered list keeps a
                                   ' dialog that is still closing from being answered twice.
                                   If f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f) Then
                                       answered.Add(f)
                                       answer(f)
                                   End If
                               Next
                           End Sub
        t.Start()
        ' The caller disposes the timer through Using, which stops any further answers.
        Return t
    End Function

End Module

''' <summary>
''' A loopback server that gets the uploads through the in-process proxy setting and gives
''' every request the same reply.
''' </summary>
Class UploadServer
    Implements IDisposable

    Private ReadOnly mListener As New HttpListener
    Private ReadOnly mReply As String
    Private ReadOnly mStatus As Integer
    Public Requests As Integer
    ''' <summary>Reset to hold each reply, after the request is counted, until it is set.</summary>
    Public ReadOnly Hold As New Threading.ManualResetEventSlim(True)

    Sub New(ByVal reply As String, Optional ByVal status As Integer = 200)
        ' Binding port 0 gets a free port from the OS; the probe is stopped so HttpListener can
        ' take that port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        mReply = reply
        mStatus = status
        mListener.Prefixes.Add(String.Format("http://*:{0}/", port))
        mListener.Start()
        mListener.BeginGetContext(AddressOf Answer, Nothing)
        ' Every WebRequest using the default proxy now goes to this server whatever its URL, so
        ' uploads to the library's fixed address arrive here.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", port)
    End Sub

    Private Sub Answer(ByVal ar As IAsyncResult)
        Dim ctx As HttpListenerContext
        Try
            ctx = mListener.EndGetContext(ar)
            ' Listening starts again before this request is handled, so another request can be
            ' accepted while this one waits on Hold.
            mListener.BeginGetContext(AddressOf Answer, Nothing)
        Catch ex As Exception
            ' EndGetContext throws once Dispose has closed the listener, and the callback then
            ' ends quietly.
            Return
        End Try
        ' The request body is read to the end before the reply is written.
        ctx.Request.InputStream.CopyTo(Stream.Null)
        ' Callbacks run on pool threads while the test polls Requests, so the increment is atomic.
        Threading.Interlocked.Increment(Requests)
        ' Hold starts set, so replies go out at once unless a test resets it.
        Hold.Wait()
        Dim data As Byte() = Text.Encoding.UTF8.GetBytes(mReply)
        ctx.Response.StatusCode = mStatus
        ctx.Response.ContentLength64 = data.Length
        ctx.Response.OutputStream.Write(data, 0, data.Length)
        ctx.Response.Close()
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        mListener.Close()
    End Sub

End Class
