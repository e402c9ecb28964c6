''' <summary>
''' Exception thrown by TMServerEnabler.
''' </summary>
''' <remarks></remarks>
''' 
<Serializable()>  _
Public Class TMServerEnablerException
    Inherits ApplicationException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

End Class
