' Event data that pairs a language number with a permission number for a user-permissions editor.
' Both are plain Integers stored as given, with no range check. The parameterless constructor
' leaves both at 0, and the two-argument constructor writes the fields directly rather than
' through the properties.
Option Explicit On
Option Strict On

Namespace Base

    Public Class UserLanguagePermissionsEditorEventArgs
        Inherits EventArgs

#Region "Member Variables"

        Protected m_Language As Integer
        Protected m_Permission As Integer

#End Region

#Region "Properties"

        Public Property Language() As Integer
            Get
                Return m_Language
            End Get
            Set(ByVal Value As Integer)
                m_Language = Value
            End Set
        End Property

        Public Property Permission() As Integer
            Get
                Return m_Permission
            End Get
            Set(ByVal Value As Integer)
                m_Permission = Value
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
        End Sub

        Public Sub New(ByVal language As Integer, ByVal permission As Integer)
            m_Language = language
            m_Permission = permission
        End Sub

#End Region

    End Class

End Namespace
