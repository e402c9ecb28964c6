''' <summary>
''' Exception used when the proxy configuration information is invalid.
''' </summary>
''' <remarks></remarks>
''' 
<Serializable()>  _
Public Class ProxyConfigurationException
    Inherits ApplicationException

    ''' <summary>
    ''' This leaves the message at the ApplicationException default.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

End Class
