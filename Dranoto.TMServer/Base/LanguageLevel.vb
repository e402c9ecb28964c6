' Holds one permission level as an integer, either a real level or one of the sentinel constants
' below; a new instance starts at NotRetrieved.
Namespace Base
Public Class LanguageLevel

#Region "Constants"
    Public Const NoWriteAllowed As Int32 = -1
    ''' <summary>
    ''' Placed one below NotRetrieved so that both sentinels sit at the top of the Int32 range and
    ''' stay distinct.
    ''' </summary>
    Public Const NoPermissionDefined As Int32 = Int32.MaxValue - 1
    Public Const NotRetrieved As Int32 = Int32.MaxValue
#End Region

#Region "Properties"
    Public Level As Int32 = NotRetrieved
#End Region

#Region "Contructor"
    Public Sub New(ByVal NewLevel As Int32)
        MyClass.New()
        Me.Level = NewLevel
    End Sub

    Public Sub New()
        MyBase.New()
        Me.Level = NotRetrieved
    End Sub
#End Region

End Class
End Namespace
