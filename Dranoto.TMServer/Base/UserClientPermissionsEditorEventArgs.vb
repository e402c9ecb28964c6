' Event data naming one client for a user-permissions editor. m_Client has no initializer, so the
' parameterless constructor leaves Client as Nothing.
Option Explicit On
Option Strict On

Namespace Base

    Public Class UserClientPermissionsEditorEventArgs
        Inherits EventArgs

#Region "Member Variables"

        Protected m_Client As String

#End Region

#Region "Properties"

        Public Property Client() As String
            Get
                Return m_Client
            End Get
            Set(ByVal Value As String)
                m_Client = Value
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
        End Sub

        Public Sub New(ByVal client As String)
            m_Client = client
        End Sub

#End Region

    End Class

End Namespace
