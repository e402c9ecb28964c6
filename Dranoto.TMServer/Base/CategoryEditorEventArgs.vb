' Event data that passes a category name and its value as two plain strings.
Imports System
Namespace Base
Public Class CategoryEditorEventArgs
    Inherits EventArgs
    Protected m_CategoryName As String
    Public Property CategoryName() As String
        Get
            Return m_CategoryName
        End Get

        Set(ByVal Value As String)
            m_CategoryName = Value
        End Set
    End Property

    Protected m_CategoryValue As String
    Public Property CategoryValue() As String
        Get
            Return m_CategoryValue
        End Get

        Set(ByVal Value As String)
            m_CategoryValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves both name and value as Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Stores both strings as given, with no checks; Nothing is allowed for either.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal value As String)
        Me.m_CategoryName = name
        Me.m_CategoryValue = value
    End Sub
End Class
End Namespace
