' Holds two serializable message shapes: a request with byte-array username, password, AES key and
' signature plus an integer salt length, and a response with string identifier and expiry time
' plus a byte-array signature. The classes only store values, with no validation or conversion.
' Array properties return the same array instance that was set, so callers share it. Both types
' are compiled only when neither DESKTOP nor CFWIN is defined.
Imports Dranoto.TMServer.Base

#If (Not DESKTOP) AndAlso (Not CFWIN) Then
Namespace Base
	<Serializable()> _
	Public Class SctResponseMessage
		Protected m_SctIdentifier As String
		''' <summary>
		''' Kept as a string; no format is enforced here.
		''' </summary>
		Protected m_SctExpiryTime As String
		Protected m_Signature() As Byte

		Property SctIdentifier() As String
			Set(ByVal Value As String)
				m_SctIdentifier = Value
			End Set
			Get
				Return m_SctIdentifier
			End Get
		End Property

		Property SctExpiryTime() As String
			Set(ByVal Value As String)
				m_SctExpiryTime = Value
			End Set
			Get
				Return m_SctExpiryTime
			End Get
		End Property

		Property Signature() As Byte()
			Set(ByVal Value As Byte())
				m_Signature = Value
			End Set
			Get
				Return m_Signature
			End Get
		End Property


	End Class

	<Serializable()> _
	Public Class SctRequestMessage
		Protected m_Username() As Byte
		Protected m_Password() As Byte
		Protected m_AESKey() As Byte
		''' <summary>
		''' Plain integer with no range check; it is 0 until set.
		''' </summary>
		Protected m_SaltLength As Integer
		Protected m_Signature() As Byte

		Property Username() As Byte()
			Set(ByVal Value As Byte())
				m_Username = Value
			End Set
			Get
				Return m_Username
			End Get
		End Property

		Property Password() As Byte()
			Set(ByVal Value As Byte())
				m_Password = Value
			End Set
			Get
				Return m_Password
			End Get
		End Property

		Property AESKey() As Byte()
			Set(ByVal Value As Byte())
				m_AESKey = Value
			End Set
			Get
				Return m_AESKey
			End Get
		End Property

		Property SaltLength() As Integer
			Set(ByVal Value As Integer)
				m_SaltLength = Value
			End Set
			Get
				Return m_SaltLength
			End Get
		End Property

		Property Signature() As Byte()
			Set(ByVal Value As Byte())
				m_Signature = Value
			End Set
			Get
				Return m_Signature
			End Get
		End Property


	End Class

End Namespace
#End If
