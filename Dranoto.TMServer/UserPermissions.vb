' Bundles a user's access limits: a restricted flag, per-language levels, allowed clients, allowed
' subjects, allowed project IDs and a default language level. User.Permissions reads
' DefaultPermission.Level to decide whether permissions count as retrieved.
Option Explicit On
Option Strict On

Imports Dranoto.TMServer.Base
Imports Zendaren

Public Class UserPermissions

#Region " Member Variables "

    Protected m_Restricted As Boolean
    Protected m_LanguageLevels As New LanguageLevelDictionary
    ''' <summary>
    ''' The lists start empty rather than Nothing, but the setters accept Nothing, so code that
    ''' reads Length needs a guard.
    ''' </summary>
    Protected m_ClientPermissions() As String = {}
    Protected m_SubjectPermissions() As String = {}
    Protected m_ProjectPermissions() As Int32 = {}
    ''' <summary>
    ''' Built from Integer.MaxValue, the value User.Permissions looks for in DefaultPermission.Level
    ''' when it decides that permissions were not retrieved.
    ''' </summary>
    Protected m_DefaultPermission As New LanguageLevel(Integer.MaxValue)

#End Region

#Region " Properties "

    Public Property Restricted() As Boolean
        Get
            Return m_Restricted
        End Get
        Set(ByVal Value As Boolean)
            m_Restricted = Value
        End Set
    End Property

    Public Property LanguageLevels() As LanguageLevelDictionary
        Get
            Return m_LanguageLevels
        End Get
        Set(ByVal Value As LanguageLevelDictionary)
            m_LanguageLevels = Value
        End Set
    End Property

    Public Property ClientPermissions() As String()
        Get
            Return m_ClientPermissions
        End Get
        Set(ByVal Value As String())
            m_ClientPermissions = Value
        End Set
    End Property

    Public Property SubjectPermissions() As String()
        Get
            Return m_SubjectPermissions
        End Get
        Set(ByVal Value As String())
            m_SubjectPermissions = Value
        End Set
    End Property

    Public Property ProjectPermissions() As Int32()
        Get
            Return m_ProjectPermissions
        End Get
        Set(ByVal Value As Int32())
            m_ProjectPermissions = Value
        End Set
    End Property

    Public Property DefaultPermission() As LanguageLevel
        Get
            Return m_DefaultPermission
        End Get
        Set(ByVal Value As LanguageLevel)
            m_DefaultPermission = Value
        End Set
    End Property

#End Region

End Class
