' Describes one TM field to read, together with the language and text encoding to use for it.
' These are fixed at construction, since every property is read-only. The shorter constructors
' chain to the full one and fill in Encoding.Default or Integer.MinValue for the missing argument.
Option Strict On
Option Explicit On
Imports System.Text

Namespace Base
    Public Class TMFieldEntry

#Region "Contructors"
        Public Sub New(ByVal field As TMField, ByVal languageID As Integer, ByVal encoding As Encoding)
            _field = field
            _languageID = languageID
            _encoding = encoding
        End Sub

        Public Sub New(ByVal field As TMField, ByVal languageID As Integer)
            Me.New(field, languageID, Encoding.Default)
        End Sub

        Public Sub New(ByVal field As TMField, ByVal encoding As Encoding)
            ' With no language given, LanguageID reads back as Integer.MinValue, which is distinct
            ' from NotRetrieved (Integer.MaxValue).
            Me.New(field, Integer.MinValue, encoding)
        End Sub
#End Region

#Region "Constants"
        Public Const NotRetrieved As Integer = Integer.MaxValue
#End Region

#Region "Properties"
        Public ReadOnly Property Field() As TMField
            Get
                Return _field
            End Get
        End Property
        Public ReadOnly Property LanguageID() As Integer
            Get
                Return _languageID
            End Get
        End Property
        Public ReadOnly Property Encodign() As Encoding
            Get
                Return _encoding
            End Get
        End Property
#End Region

#Region "Attributes"

        Private _field As TMField

        Private _languageID As Integer

        Private _encoding As Encoding
#End Region

    End Class
End Namespace
