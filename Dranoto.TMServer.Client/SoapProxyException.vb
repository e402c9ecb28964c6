''' <summary>
''' Exception thrown by the SOAP proxy.
''' </summary>
''' <remarks></remarks>
''' 
<Serializable()>  _
Public Class SoapProxyException
    Inherits ApplicationException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

End Class
