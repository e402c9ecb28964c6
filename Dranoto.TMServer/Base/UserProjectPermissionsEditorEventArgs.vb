' Event data naming one project for a user-permissions editor. Project is a string while
' UserPermissions holds project permissions as Int32 values, so a handler that links the two has
' to convert.
Option Explicit On
Option Strict On

Namespace Base

	Public Class UserProjectPermissionsEditorEventArgs
		Inherits EventArgs

#Region "Member Variables"

		Protected m_Project As String

#End Region

#Region "Properties"

		Public Property Project() As String
			Get
				Return m_Project
			End Get
			Set(ByVal Value As String)
				m_Project = Value
			End Set
		End Property

#End Region

#Region "Constructors"

        Public Sub New()
        End Sub

        Public Sub New(ByVal project As String)
            m_Project = project
		End Sub

#End Region

	End Class

End Namespace
