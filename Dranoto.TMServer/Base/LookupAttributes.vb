' Holds three strings for the ILookupAttributes interface: an attribute's name, its type and its
' value. The properties read and write the fields directly, with no checks or conversion.
Namespace Base
Public Class LookupAttributes
    Implements Design.ILookupAttributes

#Region "Fields"
    Protected m_AttributeName As String = String.Empty
    Protected m_AttributeType As String = String.Empty
    Protected m_AttributeValue As String = String.Empty
#End Region

#Region "Properties"
    Public Property AttributeName() As String Implements Design.ILookupAttributes.AttributeName
        Get
            Return Me.m_AttributeName
        End Get
        Set(ByVal Value As String)
            Me.m_AttributeName = Value
        End Set
    End Property

    Public Property AttributeType() As String Implements Design.ILookupAttributes.AttributeType
        Get
            Return Me.m_AttributeType
        End Get
        Set(ByVal Value As String)
            Me.m_AttributeType = Value
        End Set
    End Property

    Public Property AttributeValue() As String Implements Design.ILookupAttributes.AttributeValue
        Get
            Return Me.m_AttributeValue
        End Get
        Set(ByVal Value As String)
            Me.m_AttributeValue = Value
        End Set
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Declaring only this constructor removes the implicit parameterless one, so each instance has
    ''' to be built with all three values. Passing Nothing replaces the String.Empty defaults of the
    ''' fields.
    ''' </summary>
    Public Sub New(ByVal AttributeName As String, ByVal AttributeType As String, ByVal AttributeValue As String)
        MyBase.New()
        Me.m_AttributeName = AttributeName
        Me.m_AttributeType = AttributeType
        Me.m_AttributeValue = AttributeValue
    End Sub
#End Region

End Class
End Namespace
