''' <summary>
''' Builds and serves the site with the repository's start script on free loopback ports, for the
''' length of the test run.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    Public ReadOnly Root As String
    Public ReadOnly PageUri As Uri
    ''' <summary>
    ''' This client is shared by every test in the collection and is disposed together with the
    ''' fixture.
    ''' </summary>
    Public ReadOnly Client As New HttpClient()
    Private ReadOnly _server As Process
    ''' <summary>
    ''' Holds the start script's stdout and stderr lines, which are reported when startup fails.
    ''' </summary>
    Private ReadOnly _output As New Text.StringBuilder()

    Public Sub New()
        Root = AppContext.BaseDirectory
        ' Walks up from the test binaries until it reaches the directory that holds start.sh.
        Do Until IO.File.Exists(IO.Path.Combine(Root, "start.sh"))
            Root = IO.Path.GetDirectoryName(Root)
        Loop
        ' Port 0 lets the operating system choose a free port. Both listeners are started before
        ' either port is read, so the two ports differ. They are stopped again so that the start
        ' script can bind them.
        Dim listeners = {New TcpListener(IPAddress.Loopback, 0), New TcpListener(IPAddress.Loopback, 0)}
        For Each listener In listeners
            listener.Start()
        Next
        Dim port = CType(listeners(0).LocalEndpoint, IPEndPoint).Port
        Dim fastCgiPort = CType(listeners(1).LocalEndpoint, IPEndPoint).Port
        For Each listener In listeners
            listener.Stop()
        Next
        PageUri = New Uri($"http://127.0.0.1:{port}/error/blockedipaddress.aspx")

        Dim start As New ProcessStartInfo("bash", "start.sh") With {
            .WorkingDirectory = Root,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True
        }
        start.Environment("PORT") = port.ToString()
        start.Environment("FASTCGI_PORT") = fastCgiPort.ToString()
        _server = Process.Start(start)
        ' These handlers run on other threads, which is why Log locks the builder.
        AddHandler _server.OutputDataReceived, Sub(s, e) Log(e.Data)
        AddHandler _server.ErrorDataReceived, Sub(s, e) Log(e.Data)
        _server.BeginOutputReadLine()
        _server.BeginErrorReadLine()

        ' Polls every 500 ms for up to three minutes. A refused connection surfaces from Result as
        ' an AggregateException and is ignored. If the script exits, the loop fails at once with
        ' its output.
        Dim deadline = DateTime.UtcNow.AddMinutes(3)
        Do
            If _server.HasExited Then Throw New InvalidOperationException("start.sh stopped:" & vbLf & _output.ToString())
            Try
                If GetPage().StatusCode = HttpStatusCode.OK Then Return
            Catch ex As AggregateException
            End Try
            If DateTime.UtcNow > deadline Then Throw New TimeoutException("The site did not start:" & vbLf & _output.ToString())
            Threading.Thread.Sleep(500)
        Loop
    End Sub

    Private Sub Log(line As String)
        SyncLock _output
            _output.AppendLine(line)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The query is resolved against the page's address, so "?q=..." replaces only the query. The
    ''' header is added without validation, so unusual values such as leading spaces are sent as
    ''' they are.
    ''' </summary>
    Public Function GetPage(Optional query As String = "", Optional forwardedFor As String = Nothing) As HttpResponseMessage
        Dim request As New HttpRequestMessage(HttpMethod.Get, New Uri(PageUri, query))
        If forwardedFor IsNot Nothing Then request.Headers.TryAddWithoutValidation("X-Forwarded-For", forwardedFor)
        Return Client.SendAsync(request).Result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' TERM lets the start script stop nginx and the FastCGI server itself.
        Process.Start("kill", "-TERM " & _server.Id).WaitForExit()
        ' If the script has not exited after 20 seconds, the whole process tree is killed.
        If Not _server.WaitForExit(20000) Then _server.Kill(True)
        Client.Dispose()
    End Sub
End Class

''' <summary>
''' Ties the name "Site" to one SiteFixture. xUnit creates it once for every class marked with that
''' collection, runs those tests one after another, and disposes it afterwards.
''' </summary>
<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class
