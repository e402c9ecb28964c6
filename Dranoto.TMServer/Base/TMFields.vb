' Pairs a name with a TMField value; TMFieldsCollection builds its fixed list from these pairs.
' Both values are settable, and the parameterless constructor leaves FieldName as Nothing and
' field at the enum's default.
Option Strict On
Option Explicit On

Namespace Base
    Public Class TMFields


#Region "Constructors"
        ''' <summary>
        ''' The name is stored as given and is not checked against the field's own name.
        ''' </summary>
        Public Sub New(ByVal fieldName As String, ByVal [field] As TMField)
            MyBase.New()
            _fieldName = fieldName
            _field = [field]
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub
#End Region

#Region "Properties"

        Public Property FieldName() As String
            Get
                Return _fieldName
            End Get
            Set(ByVal value As String)
                _fieldName = value
            End Set
        End Property

        Public Property field() As TMField
            Get
                Return _field
            End Get
            Set(ByVal value As TMField)
                _field = value
            End Set
        End Property

#End Region

#Region "Attributes"

        Private _fieldName As String
        Private _field As TMField
#End Region

    End Class
End Namespace
