Imports System
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

Namespace Base
''' <summary>
''' One translation pair without the project-level settings, which ProjectTranslationPairs holds once
''' for all its pairs and TranslationPair adds around it. Strings start as String.Empty.
''' </summary>
<Serializable(), ComVisible(True)>
<ClassInterface(ClassInterfaceType.None)>
<XmlRoot(ElementName:="BaseTranslationPair", Namespace:="http://www.dranoto.com/schema/TMServer")>
<ProgId("Dranoto_TMServer_Base.BaseTranslationPair"), Guid("7E3C2B91-0D4A-4F6E-8B15-C9A2E6D47F08")>
Public Class BaseTranslationPair
    Implements Dranoto.TMServer.Design.IBaseTranslationPair

#Region " Private Members "
    ''' <summary>
    ''' Fields are Protected so a derived class can reach them directly; XmlSerializer reads and
    ''' writes only the public properties below, so those names, not these, make up the XML.
    ''' </summary>
    Protected m_SrcSentence As String = String.Empty
    Protected m_TgtSentence As String = String.Empty
    ''' <summary>
    ''' Int32 fields start at 0, so an ID that was never set cannot be told from a real ID 0, unlike
    ''' File, which marks unset IDs with Integer.MinValue.
    ''' </summary>
    Protected m_SrcLangID As Int32
    Protected m_TgtLangID As Int32
    ''' <summary>
    ''' FileID and Filename are stored apart; setting one never updates or checks the other.
    ''' </summary>
    Protected m_FileID As Int32
    Protected m_Filename As String = String.Empty
    ''' <summary>
    ''' RowID is a String here, while IContextInfo declares its RowID as Int32.
    ''' </summary>
    Protected m_RowID As String = String.Empty
    Protected m_SrcUserNick As String = String.Empty
    Protected m_TgtUserNick As String = String.Empty
    ''' <summary>
    ''' Unset date stamps hold DateTime.MinValue, the default of the type; set values keep whatever
    ''' Kind the caller gave them.
    ''' </summary>
    Protected m_SrcDateStamp As DateTime
    Protected m_TgtDateStamp As DateTime
    Protected m_TranslationID As Int32
    Protected m_SrcSentenceIndex As String = String.Empty
    Protected m_TgtSentenceIndex As String = String.Empty
#End Region

#Region " IBaseTranslationPair Members "
    ''' <summary>
    ''' Each setter stores the value as given with no check, so assigning Nothing replaces the
    ''' String.Empty start value and the getter then returns Nothing.
    ''' </summary>
    Public Property SrcSentence() As String Implements Dranoto.TMServer.Design.IBaseTranslationPair.SrcSentence
        Get
            Return m_SrcSentence
        End Get
        Set(ByVal Value As String)
            m_SrcSentence = Value
        End Set
    End Property

    Public Property TgtSentence() As String Implements Dranoto.TMServer.Design.IBaseTranslationPair.TgtSentence
        Get
            Return m_TgtSentence
        End Get
        Set(ByVal Value As String)
            m_TgtSentence = Value
        End Set
    End Property

    ''' <summary>
    ''' Language IDs are plain Int32 values taken without any range check.
    ''' </summary>
    Public Property SrcLangID() As Int32 Implements Dranoto.TMServer.Design.IBaseTranslationPair.SrcLangID
        Get
            Return m_SrcLangID
        End Get
        Set(ByVal Value As Int32)
            m_SrcLangID = Value
        End Set
    End Property

    Public Property TgtLangID() As Int32 Implements Dranoto.TMServer.Design.IBaseTranslationPair.TgtLangID
        Get
            Return m_TgtLangID
        End Get
        Set(ByVal Value As Int32)
            m_TgtLangID = Value
        End Set
    End Property

    Public Property FileID() As Int32 Implements Dranoto.TMServer.Design.IBaseTranslationPair.FileID
        Get
            Return m_FileID
        End Get
        Set(ByVal Value As Int32)
            m_FileID = Value
        End Set
    End Property

    Public Property Filename() As String Implements Dranoto.TMServer.Design.IBaseTranslationPair.Filename
        Get
            Return m_Filename
        End Get
        Set(ByVal Value As String)
            m_Filename = Value
        End Set
    End Property

    Public Property RowID() As String Implements Dranoto.TMServer.Design.IBaseTranslationPair.RowID
        Get
            Return m_RowID
        End Get
        Set(ByVal Value As String)
            m_RowID = Value
        End Set
    End Property

    ''' <summary>
    ''' Source and target each keep their own user nick and date stamp, and the two sides are set
    ''' independently of each other.
    ''' </summary>
    Public Property SrcUserNick() As String Implements Dranoto.TMServer.Design.IBaseTranslationPair.SrcUserNick
        Get
            Return m_SrcUserNick
        End Get
        Set(ByVal Value As String)
            m_SrcUserNick = Value
        End Set
    End Property

    Public Property TgtUserNick() As String Implements Dranoto.TMServer.Design.IBaseTranslationPair.TgtUserNick
        Get
            Return m_TgtUserNick
        End Get
        Set(ByVal Value As String)
            m_TgtUserNick = Value
        End Set
    End Property

    Public Property SrcDateStamp() As DateTime Implements Dranoto.TMServer.Design.IBaseTranslationPair.SrcDateStamp
        Get
            Return m_SrcDateStamp
        End Get
        Set(ByVal Value As DateTime)
            m_SrcDateStamp = Value
        End Set
    End Property

    Public Property TgtDateStamp() As DateTime Implements Dranoto.TMServer.Design.IBaseTranslationPair.TgtDateStamp
        Get
            Return m_TgtDateStamp
        End Get
        Set(ByVal Value As DateTime)
            m_TgtDateStamp = Value
        End Set
    End Property

    ''' <summary>
    ''' TranslationID also defaults to 0 and is never produced here; a caller has to assign it.
    ''' </summary>
    Public Property TranslationID() As Int32 Implements Dranoto.TMServer.Design.IBaseTranslationPair.TranslationID
        Get
            Return m_TranslationID
        End Get
        Set(ByVal Value As Int32)
            m_TranslationID = Value
        End Set
    End Property

    ''' <summary>
    ''' The sentence indexes are Strings stored with no link to SrcSentence or TgtSentence, so
    ''' changing a sentence leaves its index as it was.
    ''' </summary>
    Public Property SrcSentenceIndex() As String Implements Dranoto.TMServer.Design.IBaseTranslationPair.SrcSentenceIndex
        Get
            Return m_SrcSentenceIndex
        End Get
        Set(ByVal Value As String)
            m_SrcSentenceIndex = Value
        End Set
    End Property

    Public Property TgtSentenceIndex() As String Implements Dranoto.TMServer.Design.IBaseTranslationPair.TgtSentenceIndex
        Get
            Return m_TgtSentenceIndex
        End Get
        Set(ByVal Value As String)
            ' Last of the fourteen members of IBaseTranslationPair; any new member of that
            ' interface needs a matching property here with an Implements clause, or the class no
            ' longer compiles.
            m_TgtSentenceIndex = Value
        End Set
    End Property

#End Region

End Class 'BaseTranslationPair
End Namespace
