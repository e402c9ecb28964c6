''' <summary>
''' Exception thrown by the binary TCP proxy.
''' </summary>
''' <remarks></remarks>
''' 
<Serializable()>  _
Public Class BinaryTcpProxyException
    Inherits ApplicationException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

End Class
