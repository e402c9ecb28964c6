' Holds one sentence of a translation memory entry with its bookkeeping: the translation it
' belongs to, its language, a timestamp, the editing user, a permission level, and checked, source
' and duplicate flags. Every value lives in a protected field, and the properties pass straight
' through to those fields. The exception is LangID, which is not stored; it is built from
' PrimaryLangID and SubLangID, and split back into them, through the Language helpers. The class
' is Serializable and has a public parameterless constructor, so binary and XML serialization can
' both rebuild it.
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

Namespace Base

    <Serializable()> _
    Public Class Sentence

#Region "Contructors"
        ''' <summary>
        ''' Only the string fields and PermissionLevel are set here. TranslationID stays 0,
        ''' DateStamp stays DateTime.MinValue and the three flags stay False. Starting the strings
        ''' at "" means a new instance returns an empty string, not Nothing, from Sentence,
        ''' SentenceIndex and UserNick until a caller assigns them.
        ''' </summary>
        Public Sub New()
            m_Sentence = ""
            m_SentenceIndex = ""
            m_UserNick = ""
            m_PermissionLevel = 0
        End Sub

#End Region

#Region "Properties"
        Public Property TranslationID() As Integer
            Get
                Return m_TranslationID
            End Get
            Set(ByVal value As Integer)
                m_TranslationID = value
            End Set
        End Property

        Public Property PrimaryLangID As PrimaryLangID
            Get
                Return m_PrimaryLangID
            End Get
            Set(value As PrimaryLangID)
                m_PrimaryLangID = value
            End Set
        End Property

        Public Property DateStamp() As DateTime
            Get
                Return m_DateStamp
            End Get
            Set(ByVal value As DateTime)
                m_DateStamp = value
            End Set
        End Property

        Public Property SubLangID As SubLangID
            Get
                Return m_SubLangID
            End Get
            Set(value As SubLangID)
                m_SubLangID = value
            End Set
        End Property

        Public Property Sentence() As String
            Get
                Return m_Sentence
            End Get
            Set(ByVal value As String)
                m_Sentence = value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer skips this property, so after XML deserialization SentenceIndex keeps the
        ''' "" set by the constructor instead of the sender's value.
        ''' </summary>
        <XmlIgnore()> _
        Public Property SentenceIndex() As String
            Get
                Return m_SentenceIndex
            End Get
            Set(ByVal value As String)
                m_SentenceIndex = value
            End Set
        End Property

        Public Property SentenceChecked() As Boolean
            Get
                Return m_SentenceChecked
            End Get
            Set(ByVal value As Boolean)
                m_SentenceChecked = value
            End Set
        End Property

        Public Property IsSource() As Boolean
            Get
                Return m_IsSource
            End Get
            Set(ByVal value As Boolean)
                m_IsSource = value
            End Set
        End Property

        Public Property IsDuplicate() As Boolean
            Get
                Return m_IsDuplicate
            End Get
            Set(ByVal value As Boolean)
                m_IsDuplicate = value
            End Set
        End Property

        ''' <summary>
        ''' With isNullable, a Nothing nick is written as an element marked xsi:nil instead of being
        ''' left out.
        ''' </summary>
        <XmlElement(isNullable:=True)> _
        Public Property UserNick() As String
            Get
                Return m_UserNick
            End Get
            Set(ByVal value As String)
                m_UserNick = value
            End Set
        End Property

        Public Property PermissionLevel() As Integer
            Get
                Return m_PermissionLevel
            End Get
            Set(ByVal value As Integer)
                m_PermissionLevel = value
            End Set
        End Property

        ''' <summary>
        ''' LangID is read/write, so it is serialized alongside PrimaryLangID and SubLangID.
        ''' Assigning it overwrites both parts at once, and reading it reflects whatever the two
        ''' parts hold at that moment.
        ''' </summary>
        Public Property LangID() As Integer
            Get
                Return Language.MakeLangID(Me.PrimaryLangID, Me.SubLangID)
            End Get
            Set(ByVal Value As Integer)
                Me.PrimaryLangID = Language.GetPrimaryLangID(Value)
                Me.SubLangID = Language.GetSubLangID(Value)
            End Set
        End Property

#End Region

#Region "Attributes"
        Protected m_TranslationID As Integer
        Protected m_PrimaryLangID As PrimaryLangID
        Protected m_SubLangID As SubLangID
        Protected m_Sentence As String
        Protected m_SentenceIndex As String
        Protected m_SentenceChecked As Boolean
        Protected m_IsSource As Boolean
        Protected m_IsDuplicate As Boolean
        Protected m_DateStamp As DateTime
        Protected m_UserNick As String
        Protected m_PermissionLevel As Integer

#End Region

    End Class
End Namespace
