Namespace Base

    ''' <summary>
    ''' Represents the information related to a Terminology Relation Type
    ''' </summary>
Public Class TerminologyRelationType

#Region "Constructors"
    ''' <summary>
    ''' Every flag starts False and Name and Token start as Nothing. The flags are only stored here,
    ''' and nothing in this class enforces them.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Each of the four flags is independent. Setting one leaves the others unchanged, so any
    ''' combination can be stored, such as transitive but not reflexive.
    ''' </summary>
    Public Property IsIntraLanguage() As Boolean
        Get
            Return m_IsIntraLanguage
        End Get
        Set(ByVal value As Boolean)
            m_IsIntraLanguage = value
        End Set
    End Property

    Public Property IsSymmetric() As Boolean
        Get
            Return m_IsSymmetric
        End Get
        Set(ByVal value As Boolean)
            m_IsSymmetric = value
        End Set
    End Property

    Public Property IsTransitive() As Boolean
        Get
            Return m_IsTransitive
        End Get
        Set(ByVal value As Boolean)
            m_IsTransitive = value
        End Set
    End Property

    Public Property IsReflexive() As Boolean
        Get
            Return m_IsReflexive
        End Get
        Set(ByVal value As Boolean)
            m_IsReflexive = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    ''' <summary>
    ''' Token and Name are kept in separate fields. Setting one never fills in the other, and
    ''' neither setter checks for Nothing or duplicates.
    ''' </summary>
    Public Property Token() As String
        Get
            Return m_Token
        End Get
        Set(ByVal value As String)
            m_Token = value
        End Set
    End Property

    ''' <summary>
    ''' Id starts at 0. Equals and GetHashCode are not overridden, so two instances with the same Id
    ''' and Token still compare by reference.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return m_Id
        End Get
        Set(ByVal value As Integer)
            m_Id = value
        End Set
    End Property

#End Region

#Region "Attributes"

    ''' <summary>
    ''' The fields are Protected, so a derived class can change them without going through the
    ''' property setters.
    ''' </summary>
    Protected m_Id As Integer
    Protected m_Token As String
    Protected m_Name As String
    Protected m_IsReflexive As Boolean
    Protected m_IsTransitive As Boolean
    Protected m_IsSymmetric As Boolean
    Protected m_IsIntraLanguage As Boolean

#End Region

End Class
End Namespace
