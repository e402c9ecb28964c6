' Mutable holder for a field selection: the TM field, a language ID, an encoding given by name,
' and a column name. The parameterless constructor sets nothing, so until FieldSelection or the
' setters run, the strings are Nothing and LangID is 0.
Option Strict On
Option Explicit On

Namespace Base
    Public Class TMFieldSelection

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

#Region "Methods"

        ''' <summary>
        ''' A plain Sub, not a constructor, that overwrites all four values in one call; it can be
        ''' called again to repoint an existing instance.
        ''' </summary>
        Public Sub FieldSelection(ByVal field As TMField, ByVal langID As Integer, ByVal encoding As String, ByVal columnName As String)
            _field = field
            _langID = langID
            _encoding = encoding
            _columnName = columnName
        End Sub

#End Region

#Region "Properties"
        Public Property Field() As TMField
            Get
                Return _field
            End Get
            Set(ByVal value As TMField)
                _field = value
            End Set
        End Property

        Public Property LangID() As Integer
            Get
                Return _langID
            End Get
            Set(ByVal value As Integer)
                _langID = value
            End Set
        End Property

        ''' <summary>
        ''' The encoding is kept here as a string, unlike the Encoding object that TMFieldEntry
        ''' holds.
        ''' </summary>
        Public Property Encoding() As String
            Get
                Return _encoding
            End Get
            Set(ByVal value As String)
                _encoding = value
            End Set
        End Property

        Public Property ColumnName() As String
            Get
                Return _columnName
            End Get
            Set(ByVal value As String)
                _columnName = value
            End Set
        End Property

#End Region

#Region "Attributes"
        Private _field As TMField
        Private _langID As Int32
        Private _encoding As String
        Private _columnName As String
#End Region

    End Class
End Namespace
