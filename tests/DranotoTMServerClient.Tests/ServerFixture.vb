Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the stand-in TM server (stubs/TMServer, built with this project) under mono as a child
''' process on free loopback ports, so that .NET Remoting really crosses processes, and ends it.
''' </summary>
Public Class ServerFixture
    Implements IDisposable

    ''' <summary>
    ''' The three ports are chosen when the fixture is built and handed to the server on its command
    ''' line.
    ''' </summary>
    Public ReadOnly RemotingPort As Integer = FreePort()
    Public ReadOnly HttpPort As Integer = FreePort()
    Public ReadOnly SoapTcpPort As Integer = FreePort()
    Private ReadOnly m_Server As Process

    Public Sub New()
        ' bin/<Configuration>/net48 of this project, beside bin/<Configuration>/net48 of the stand-in.
        Dim here As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Walks up from this project's output folder and into the server's bin folder. It uses the
        ' same configuration folder name: for bin/Debug/net48, here.Parent.Name is Debug.
        Dim exe As String = Path.GetFullPath(Path.Combine(here.FullName, "../../../../../stubs/TMServer/bin", here.Parent.Name, "net48/TMServer.exe"))
        ' The executable path is quoted so a path with spaces stays one argument, and each port is
        ' passed as a named option.
        Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" --RemotingPort={1} --HttpPort={2} --SoapTcpPort={3}", exe, RemotingPort, HttpPort, SoapTcpPort))
        info.UseShellExecute = False
        m_Server = Process.Start(info)
        ' Polls every 200 ms for up to 60 seconds until all three ports accept connections.
        Dim deadline As DateTime = DateTime.UtcNow.AddSeconds(60)
        Do Until IsListening(RemotingPort) AndAlso IsListening(HttpPort) AndAlso IsListening(SoapTcpPort)
            If m_Server.HasExited OrElse DateTime.UtcNow > deadline Then
                ' Dispose is called here because a constructor that throws yields no object, so
                ' nothing else could end the child process.
                Dispose()
                Throw New InvalidOperationException("The TM server stand-in did not start: " & exe)
            End If
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>A configuration for "http", "soap.tcp" or "tcp", allowed to read and write.</summary>
    Public Function Config(ByVal kind As String, Optional ByVal password As String = "admin") As ProxyConfiguration
        Dim c As New ProxyConfiguration()
        Dim service As String = "/TEAMserver/WebService/SoapService.ashx"
        ' Only "http" and "soap.tcp" are matched by name. Any other kind falls through to the
        ' remoting tcp URI.
        Select Case kind
            Case "http" : c.DestinationUri = "http://localhost:" & HttpPort & service
            Case "soap.tcp" : c.DestinationUri = "soap.tcp://localhost:" & SoapTcpPort & service
            Case Else : c.DestinationUri = "tcp://localhost:" & RemotingPort & "/TMServer"
        End Select
        ' The token issuer is always reached over the HTTP port, whatever the destination's
        ' protocol.
        c.STRDestinationUri = "http://localhost:" & HttpPort & "/TEAMserver/WebService/TokenIssuer.ashx"
        c.STRUsername = "Admin"
        c.STRPassword = password
        c.AllowedOperations = ProxyOperations.Read Or ProxyOperations.Write
        Return c
    End Function

    Public Shared Function FreePort() As Integer
        ' Port 0 lets the operating system pick a free port, which is read back before the
        ' listener is released.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Public Shared Function IsListening(ByVal port As Integer) As Boolean
        Try
            Using client As New TcpClient()
                ' A successful connection means something is listening. A refused connection
                ' raises SocketException and yields False.
                client.Connect(IPAddress.Loopback, port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is killed only if still running, with a bounded 10-second wait for it to
        ' exit, and the process handle is then released.
        If Not m_Server.HasExited Then
            m_Server.Kill()
            m_Server.WaitForExit(10000)
        End If
        m_Server.Dispose()
    End Sub

End Class

''' <summary>
''' Binds the collection name "TMServer" to one shared ServerFixture. Test classes marked with that
''' collection reuse a single server process, and xUnit disposes it after they all finish.
''' </summary>
<CollectionDefinition("TMServer")>
Public Class ServerCollection
    Implements ICollectionFixture(Of ServerFixture)
End Class
