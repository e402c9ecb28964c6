' Carries a sentence to be translated across the COM and XML boundaries: its text, its combined
' language identifier and its translation ID in the TM. Unlike Sentence, the language is stored
' only as the single LangID integer. PrimaryLangID and SubLangID are computed from it on every
' read, and because they are read-only, XmlSerializer does not write them.
Imports System.Xml.Serialization
Imports Dranoto.TMServer.Design
Imports System.Runtime.InteropServices

Namespace Base

    ''' <summary>
    ''' Used to store information of a sentence to be translated.
    ''' </summary>
    <Serializable()> _
    <XmlRoot("sentenceInfo", IsNullable:=False, [Namespace]:="http://www.dranoto.com/schema/TMServer")> _
    <Guid("27FBC1E2-6FF3-4b8e-9084-8F4E6B95DDCB")> _
    <ProgId("Dranoto_TMServer_Base.SentenceInfo")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ComVisible(True)> _
    Public Class SentenceInfo
        Implements ISentenceInfo

#Region "Constructors"
        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor, and so does creating the object
        ''' through COM by its ProgId.
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' LangID of the sentence
        ''' </summary>
        Public Property LangID() As Integer Implements ISentenceInfo.LangID
            Get
                Return Me.m_LangID
            End Get
            Set(ByVal value As Integer)
                Me.m_LangID = value
            End Set
        End Property

        ''' <summary>
        ''' The sentence itself
        ''' </summary>
        <XmlElement(isNullable:=True)> _
        Public Property NewSentence() As String Implements ISentenceInfo.NewSentence
            Get
                Return Me.m_NewSentence
            End Get
            Set(ByVal value As String)
                Me.m_NewSentence = value
            End Set
        End Property


        ''' <summary>
        ''' The sentence's TranslationID in the TM
        ''' </summary>
        Public Property TranslationID() As Integer Implements ISentenceInfo.TranslationID
            Get
                Return Me.m_TranslationID
            End Get
            Set(ByVal value As Integer)
                Me.m_TranslationID = value
            End Set
        End Property

        ''' <summary>
        ''' Recomputed from LangID on each call, so it always matches the stored value. There is no
        ''' setter; change LangID instead.
        ''' </summary>
        Public ReadOnly Property PrimaryLangID() As PrimaryLangID
            Get
                Return Language.GetPrimaryLangID(Me.LangID)
            End Get
        End Property

        Public ReadOnly Property SubLangID() As SubLangID
            Get
                Return Language.GetSubLangID(Me.LangID)
            End Get
        End Property

#End Region

#Region "Attributes"
        Protected m_LangID As Integer
        ''' <summary>
        ''' Starting at "" means NewSentence returns an empty string, not Nothing, on a fresh
        ''' instance.
        ''' </summary>
        Protected m_NewSentence As String = ""
        Protected m_TranslationID As Integer

#End Region

    End Class
End Namespace
