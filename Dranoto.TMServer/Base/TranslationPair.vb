' Wraps an IBaseTranslationPair and adds project-level data to it for COM and XML clients. The
' sentence-level properties read and write straight through to m_BasePair. The project data and
' the two source flags live in this object's own fields. SrcAsSentence and TgtAsSentence each turn
' one side of the pair into a new Sentence every time they are read. Both constructors leave
' m_BasePair set, which every forwarding property depends on.
Option Strict On

Imports Dranoto.TMServer.Design

Imports System
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

Namespace Base

'''<summary>
''' TranslationPair
'''</summary>
<ClassInterface(ClassInterfaceType.None)> _
<Guid("5481C068-3433-4301-BB90-58FB70799F1F")> _
<ProgId("Dranoto_TMServer_Base.TranslationPair")> _
<ComVisible(True)> _
<Serializable(), _
 XmlRoot(ElementName:="TranslationPair", Namespace:="http://www.tmserver.example/schema/TMServer")>
Public Class TranslationPair

    Implements Design.ITranslationPair

#Region " Member Variables "

    ''' <summary>
    ''' These are this object's own state and are never copied to or read from m_BasePair.
    ''' </summary>
    Protected m_AllowDuplicates As Boolean
    ''' <summary>
    ''' Client, PrjTitle and Subject start as "" rather than Nothing. Their
    ''' XmlElement(IsNullable:=True) setting writes an explicit nil element only if Nothing is
    ''' assigned later.
    ''' </summary>
    Protected m_Client As String = ""
    Protected m_IsSrcSrc As Boolean
    Protected m_IsTgtSrc As Boolean
    Protected m_PrjID As Int32
    Protected m_PrjTitle As String = ""
    Protected m_Subject As String = ""
    ''' <summary>
    ''' Target of every forwarding property. It is set in both constructors and never reassigned, so
    ''' writes made through this wrapper land on the object held here.
    ''' </summary>
    Protected m_BasePair As IBaseTranslationPair

#End Region

#Region " Properties "

    ''' <summary>
    ''' Forwarded to m_BasePair. It is also copied into each Sentence built by SrcAsSentence and
    ''' TgtAsSentence, which ties both sides to the same translation.
    ''' </summary>
    Public Property TranslationID() As Int32 Implements ITranslationPair.TranslationID
        Get
            Return m_BasePair.TranslationID
        End Get
        Set(ByVal Value As Int32)
            m_BasePair.TranslationID = Value
        End Set
    End Property

    Public Property AllowDuplicates() As Boolean Implements ITranslationPair.AllowDuplicates
        Get
            Return m_AllowDuplicates
        End Get
        Set(ByVal Value As Boolean)
            m_AllowDuplicates = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property Client() As String Implements ITranslationPair.Client
        Get
            Return m_Client
        End Get
        Set(ByVal Value As String)
            m_Client = Value
        End Set
    End Property

    Public Property IsSrcSrc() As Boolean Implements ITranslationPair.IsSrcSrc
        Get
            Return m_IsSrcSrc
        End Get
        Set(ByVal Value As Boolean)
            m_IsSrcSrc = Value
        End Set
    End Property

    Public Property IsTgtSrc() As Boolean Implements ITranslationPair.IsTgtSrc
        Get
            Return m_IsTgtSrc
        End Get
        Set(ByVal Value As Boolean)
            m_IsTgtSrc = Value
        End Set
    End Property

    Public Property PrjID() As Int32 Implements ITranslationPair.PrjID
        Get
            Return m_PrjID
        End Get
        Set(ByVal Value As Int32)
            m_PrjID = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property PrjTitle() As String Implements ITranslationPair.PrjTitle
        Get
            Return m_PrjTitle
        End Get
        Set(ByVal Value As String)
            m_PrjTitle = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property Subject() As String Implements ITranslationPair.Subject
        Get
            Return m_Subject
        End Get
        Set(ByVal Value As String)
            m_Subject = Value
        End Set
    End Property

#Region " Convenience Functions "

    ''' <summary>
    ''' Built fresh on each read, so changing the returned Sentence does not touch this pair.
    ''' SrcLangID is passed to both Language.GetPrimaryLangID and Language.GetSubLangID to fill the
    ''' Sentence's two separate language fields, and IsSource comes from IsSrcSrc.
    ''' </summary>
    Public ReadOnly Property SrcAsSentence() As Sentence
        Get
            Return New Sentence With { _
                        .DateStamp = SrcDateStamp, _
                        .IsSource = IsSrcSrc, _
                        .PrimaryLangID = Language.GetPrimaryLangID(SrcLangID), _
                        .Sentence = SrcSentence, _
                        .SentenceIndex = SrcSentenceIndex, _
                        .SubLangID = Language.GetSubLangID(SrcLangID), _
                        .TranslationID = TranslationID, _
                        .UserNick = SrcUserNick, _
                        .IsDuplicate = IsDuplicate }
        End Get
    End Property

    ''' <summary>
    ''' Target-side mirror of SrcAsSentence. It takes IsSource from IsTgtSrc and shares
    ''' TranslationID and IsDuplicate with the source Sentence.
    ''' </summary>
    Public ReadOnly Property TgtAsSentence() As Sentence
        Get
            Return New Sentence With { _
                        .DateStamp = TgtDateStamp, _
                        .IsSource = IsTgtSrc, _
                        .PrimaryLangID = Language.GetPrimaryLangID(TgtLangID), _
                        .Sentence = TgtSentence, _
                        .SentenceIndex = TgtSentenceIndex, _
                        .SubLangID = Language.GetSubLangID(TgtLangID), _
                        .TranslationID = TranslationID, _
                        .UserNick = TgtUserNick, _
                        .IsDuplicate = IsDuplicate }
        End Get
    End Property

#End Region

#Region " Properties: IBaseTranslationPair implementation "

    ''' <summary>
    ''' From here on, each property forwards to m_BasePair and holds no state of its own.
    ''' </summary>
    Public Property FileID() As Int32 Implements ITranslationPair.FileID
        Get
            Return m_BasePair.FileID
        End Get
        Set(ByVal Value As Int32)
            m_BasePair.FileID = Value
        End Set
    End Property

    ''' <summary>
    ''' IsNullable:=True makes a Nothing filename serialize as a nil element instead of being left
    ''' out.
    ''' </summary>
    <XmlElement(IsNullable:=True)>
    Public Property Filename() As String Implements ITranslationPair.Filename
        Get
            Return m_BasePair.Filename
        End Get
        Set(ByVal Value As String)
            m_BasePair.Filename = Value
        End Set
    End Property

    Public Property RowID() As String Implements ITranslationPair.RowID
        Get
            Return m_BasePair.RowID
        End Get
        Set(ByVal Value As String)
            m_BasePair.RowID = Value
        End Set
    End Property

    Public Property SrcDateStamp() As System.DateTime Implements ITranslationPair.SrcDateStamp
        Get
            Return m_BasePair.SrcDateStamp
        End Get
        Set(ByVal Value As System.DateTime)
            m_BasePair.SrcDateStamp = Value
        End Set
    End Property

    Public Property SrcLangID() As Int32 Implements ITranslationPair.SrcLangID
        Get
            Return m_BasePair.SrcLangID
        End Get
        Set(ByVal Value As Int32)
            m_BasePair.SrcLangID = Value
        End Set
    End Property

    Public Property SrcSentence() As String Implements ITranslationPair.SrcSentence
        Get
            Return m_BasePair.SrcSentence
        End Get
        Set(ByVal Value As String)
            m_BasePair.SrcSentence = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property SrcUserNick() As String Implements ITranslationPair.SrcUserNick
        Get
            Return m_BasePair.SrcUserNick
        End Get
        Set(ByVal Value As String)
            m_BasePair.SrcUserNick = Value
        End Set
    End Property

    Public Property TgtDateStamp() As System.DateTime Implements ITranslationPair.TgtDateStamp
        Get
            Return m_BasePair.TgtDateStamp
        End Get
        Set(ByVal Value As System.DateTime)
            m_BasePair.TgtDateStamp = Value
        End Set
    End Property

    Public Property TgtLangID() As Int32 Implements ITranslationPair.TgtLangID
        Get
            Return m_BasePair.TgtLangID
        End Get
        Set(ByVal Value As Int32)
            m_BasePair.TgtLangID = Value
        End Set
    End Property

    Public Property TgtSentence() As String Implements ITranslationPair.TgtSentence
        Get
            Return m_BasePair.TgtSentence
        End Get
        Set(ByVal Value As String)
            m_BasePair.TgtSentence = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property TgtUserNick() As String Implements ITranslationPair.TgtUserNick
        Get
            Return m_BasePair.TgtUserNick
        End Get
        Set(ByVal Value As String)
            m_BasePair.TgtUserNick = Value
        End Set
    End Property

#End Region

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Rejects Nothing before storing it, because every forwarding property dereferences
    ''' m_BasePair. The exception names the parameter BasePair.
    ''' </summary>
    Public Sub New(ByVal basePair As IBaseTranslationPair)
        If basePair Is Nothing Then
            Throw New ArgumentNullException("BasePair")
        End If
        ' Stored first, so each Me.X assignment below goes through a forwarding property into
        ' basePair itself and writes back the value just read from it. TranslationID and the two
        ' sentence indexes are not in this list, but they are still read from basePair through
        ' forwarding.
        m_BasePair = basePair
        Me.FileID = basePair.FileID
        Me.Filename = basePair.Filename
        Me.RowID = basePair.RowID
        Me.SrcDateStamp = basePair.SrcDateStamp
        Me.SrcLangID = basePair.SrcLangID
        Me.SrcSentence = basePair.SrcSentence
        Me.SrcUserNick = basePair.SrcUserNick
        Me.TgtDateStamp = basePair.TgtDateStamp
        Me.TgtLangID = basePair.TgtLangID
        Me.TgtSentence = basePair.TgtSentence
        Me.TgtUserNick = basePair.TgtUserNick
    End Sub

    ''' <summary>
    ''' Gives XmlSerializer and COM creation a parameterless path. It fills m_BasePair with a fresh
    ''' BaseTranslationPair so the forwarding properties work without a caller-supplied pair.
    ''' </summary>
    Public Sub New()
        m_BasePair = New Base.BaseTranslationPair
    End Sub

#Region " ITranslationPair implementation "

    Public Property IsDuplicate() As Boolean Implements ITranslationPair.IsDuplicate
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Forwarded like the other base properties. Both indexes also feed the Sentence objects built
    ''' by SrcAsSentence and TgtAsSentence.
    ''' </summary>
    Public Property SrcSentenceIndex() As String Implements ITranslationPair.SrcSentenceIndex
        Get
            Return m_BasePair.SrcSentenceIndex
        End Get
        Set(value As String)
            m_BasePair.SrcSentenceIndex = value
        End Set
    End Property

    Public Property TgtSentenceIndex() As String Implements ITranslationPair.TgtSentenceIndex
        Get
            Return m_BasePair.TgtSentenceIndex
        End Get
        Set(value As String)
            m_BasePair.TgtSentenceIndex = value
        End Set
    End Property

#End Region

#End Region

End Class

End Namespace
