Namespace Design

    ''' <summary>
    ''' The object the server publishes for .NET Remoting over tcp:// (well-known name
    ''' BinaryTcpServiceFactory). It checks the credentials and hands out the service.
    ''' </summary>
    Public Interface IBinaryTcpServiceFactory

        Function CreateRemoteInstance(ByVal Username As String, ByVal Password As String) As IService

    End Interface

End Namespace
