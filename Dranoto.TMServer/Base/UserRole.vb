' Holds a role identifier, a permission level and a restricted flag, with value equality on the
' identifier and the level.
Option Strict On

Namespace Base

	Public Class UserRole

#Region "Member Variables"

		Protected m_UserRoleId As String
		''' <summary>
		''' Starts at Integer.MaxValue, so a role whose level was never assigned compares unequal to
		''' a role set to any lower level.
		''' </summary>
		Protected m_PermissionLevel As Integer = Integer.MaxValue
		Protected m_Restricted As Boolean

#End Region

#Region "Properties"

		Public Property UserRoleId() As String
			Get
				Return m_UserRoleId
			End Get
			Set(ByVal Value As String)
				m_UserRoleId = Value
			End Set
		End Property

		Public Property PermissionLevel() As Integer
			Get
				Return m_PermissionLevel
			End Get
			Set(ByVal Value As Integer)
				m_PermissionLevel = Value
			End Set
		End Property

		Public Property Restricted() As Boolean
			Get
				Return m_Restricted
			End Get
			Set(ByVal Value As Boolean)
				m_Restricted = Value
			End Set
		End Property

        ''' <summary>
        ''' Equality rests only on PermissionLevel and UserRoleId. Two roles that differ only in
        ''' Restricted compare equal.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If Not (obj Is Nothing) AndAlso obj.GetType Is GetType(UserRole) Then
                Dim otherRole As UserRole = CType(obj, UserRole)
                If otherRole.PermissionLevel = Me.PermissionLevel AndAlso String.Equals(otherRole.UserRoleId, Me.UserRoleId) Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Uses the same two fields as Equals, so equal roles hash alike, and leaves Restricted out
        ''' to match. A Nothing UserRoleId is skipped, leaving only the level's hash.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim value As Integer = Me.PermissionLevel.GetHashCode
            If Not (Me.UserRoleId Is Nothing) Then value = value Xor Me.UserRoleId.GetHashCode
            Return value
        End Function

#End Region

	End Class

End Namespace
