' Event data naming one subject for a user-permissions editor. m_Subject has no initializer, so
' Subject stays Nothing when the parameterless constructor is used.
Option Explicit On
Option Strict On

Namespace Base

	Public Class UserSubjectPermissionsEditorEventArgs
		Inherits EventArgs

#Region "Member Variables"

		Protected m_Subject As String

#End Region

#Region "Properties"

		Public Property Subject() As String
			Get
				Return m_Subject
			End Get
			Set(ByVal Value As String)
				m_Subject = Value
			End Set
		End Property

#End Region

#Region "Constructors"

		Public Sub New()
        End Sub

        Public Sub New(ByVal subject As String)
            m_Subject = subject
        End Sub

#End Region

	End Class

End Namespace
