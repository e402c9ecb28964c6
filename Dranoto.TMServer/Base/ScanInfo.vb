' Carries the parameters of one scan for matching translations. These include the source sentence
' and language ids, the neighbouring source sentences before and after it, score and sort
' settings, and switches such as exact-only, wildcard use, size limiting and power scan. Callers
' can fill it through the properties, or copy it from any IScanInfo through the second
' constructor. ContextSize counts the neighbouring sentences, and EvaluateForGuaranteedMatch uses
' that count to decide whether a guaranteed match is possible. Two extra string properties are
' kept outside the interface and outside XML serialization.
Imports System
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Design

Namespace Base
<Serializable(), ComVisible(True)>
<ClassInterface(ClassInterfaceType.None)>
<XmlRoot(ElementName:="ScanInfo", Namespace:="http://www.dranoto.com/schema/TMServer", IsNullable:=False)>
<ProgId("Dranoto_TMServer_Base.ScanInfo"), Guid("FA04E7F9-8413-44f0-9742-33730D1A42B2")>
Public Class ScanInfo
    Implements Dranoto.TMServer.Design.IScanInfo

#Region " Private Members "
    ''' <summary>
    ''' Every string field starts as String.Empty and each context array starts empty rather than
    ''' Nothing, so a fresh instance reports a ContextSize of 0 without null checks failing.
    ''' </summary>
    Protected m_Client As String = String.Empty
    Protected m_FindExactOnly As Boolean
    Protected m_IncludeFileAndProjectNames As Boolean
    Protected m_LimitSize As Boolean
    Protected m_MatchSortOption As MatchSortOption
    Protected m_MinScore As Short
    Protected m_OriginalFileName As String = String.Empty
    Protected m_PostSources As String() = {}
    Protected m_DoPowerScan As Boolean
    Protected m_PreSources As String() = {}
    Protected m_SrcLangID As Integer
    Protected m_SrcSentence As String = String.Empty
    Protected m_SrcSentenceIndex As String = String.Empty
    Protected m_SrcSentenceWithRenumberedCodes As String = String.Empty
    Protected m_Subject As String = String.Empty
    Protected m_TgtLangID As Integer
    Protected m_UseWildcards As Boolean
#End Region

#Region " Constructors "
    Public Sub New()


    End Sub 'New

    ''' <summary>
    ''' Copies every IScanInfo property from the given instance. The context arrays are shared by
    ''' reference, not duplicated. SrcSentenceIndex and SrcSentenceWithRenumberedCodes are not
    ''' copied and keep their String.Empty defaults. A null argument raises ArgumentNullException
    ''' before anything is assigned.
    ''' </summary>
    Public Sub New(ByVal baseScanInfo As Dranoto.TMServer.Design.IScanInfo)
        If baseScanInfo Is Nothing Then Throw New ArgumentNullException("baseScanInfo")
        Client = baseScanInfo.Client
        DoPowerScan = baseScanInfo.DoPowerScan
        FindExactOnly = baseScanInfo.FindExactOnly
        IncludeFileAndProjectNames = baseScanInfo.IncludeFileAndProjectNames
        LimitSize = baseScanInfo.LimitSize
        Me.MatchSortOption = baseScanInfo.MatchSortOption
        MinScore = baseScanInfo.MinScore
        OriginalFileName = baseScanInfo.OriginalFileName
        PostSourceSentences = baseScanInfo.PostSourceSentences
        PreSourceSentences = baseScanInfo.PreSourceSentences
        SrcLangID = baseScanInfo.SrcLangID
        SrcSentence = baseScanInfo.SrcSentence
        Subject = baseScanInfo.Subject
        TgtLangID = baseScanInfo.TgtLangID
        UseWildcards = baseScanInfo.UseWildcards
    End Sub

#End Region

#Region " IScanInfo Members "
    ' <summary>
    ' The Client to which the translations belong
    ' </summary>
    Public Property Client() As String Implements IInfo.Client
        Get
            Return m_Client
        End Get
        Set(ByVal Value As String)
            m_Client = Value
        End Set
    End Property

    ' <summary>
    ' If the scan should only return exact matches
    ' </summary>
    Public Property FindExactOnly() As Boolean Implements IScanInfo.FindExactOnly
        Get
            Return m_FindExactOnly
        End Get
        Set(ByVal Value As Boolean)
            m_FindExactOnly = Value
        End Set
    End Property

    ' <summary>
    ' If the query should be limited, as determined by the limiting options
    ' </summary>
    Public Property LimitSize() As Boolean Implements IScanInfo.LimitSize
        Get
            Return m_LimitSize
        End Get
        Set(ByVal Value As Boolean)
            m_LimitSize = Value
        End Set
    End Property

    ' <summary>
    ' Describes the order in which match results should be sorted
    ' </summary>
    Public Property MatchSortOption() As MatchSortOption Implements IScanInfo.MatchSortOption
        Get
            Return m_MatchSortOption
        End Get
        Set(ByVal Value As MatchSortOption)
            m_MatchSortOption = Value
        End Set
    End Property

    ' <summary>
    ' The minimum score for matches to be obtained in the scan
    ' </summary>
    Public Property MinScore() As Short Implements IScanInfo.MinScore
        Get
            Return m_MinScore
        End Get
        Set(ByVal Value As Short)
            m_MinScore = Value
        End Set
    End Property

    ' <summary>
    ' Determines if the filename and project metadataname should be included
    ' in the returned information
    ' </summary>
    Public Property IncludeFileAndProjectNames() As Boolean Implements IScanInfo.IncludeFileAndProjectNames
        Get
            Return m_IncludeFileAndProjectNames
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeFileAndProjectNames = Value
        End Set
    End Property

    ''' <summary>
    ''' Marking the element nullable lets a Nothing file name round-trip through XML as a nil
    ''' element instead of being dropped.
    ''' </summary>
    <XmlElement(IsNullable:=True)>
    Public Property OriginalFileName() As String Implements IScanInfo.OriginalFileName
        Get
            Return m_OriginalFileName
        End Get
        Set(ByVal Value As String)
            m_OriginalFileName = Value
        End Set
    End Property

    ' <summary>
    ' The source sentences located after the source sentence
    ' </summary>
    Public Property PostSourceSentences() As String() Implements IScanInfo.PostSourceSentences
        Get
            Return m_PostSources
        End Get
        Set(ByVal Value As String())
            m_PostSources = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the caller's array reference, so it can be Nothing. A Nothing array makes ContextSize
    ''' return 0 even when the pre-source array has entries.
    ''' </summary>
    Public Sub SetPostSourceSentences(<[In]()> ByRef theSentences() As String) Implements IScanInfo.SetPostSourceSentences

        m_PostSources = theSentences

    End Sub

    Public Property DoPowerScan As Boolean Implements IScanInfo.DoPowerScan
        Get
            Return m_DoPowerScan
        End Get
        Set(ByVal value As Boolean)
            m_DoPowerScan = value
        End Set
    End Property

    ' <summary>
    ' The source sentences prior to the source sentence
    ' </summary>
    Public Property PreSourceSentences() As String() Implements IScanInfo.PreSourceSentences
        Get
            Return m_PreSources
        End Get
        Set(ByVal Value As String())
            m_PreSources = Value
        End Set
    End Property

    ''' <summary>
    ''' Like SetPostSourceSentences, this keeps the caller's array reference, which may be Nothing.
    ''' </summary>
    Public Sub SetPreSourceSentences(<[In]()> ByRef theSentences() As String) Implements IScanInfo.SetPreSourceSentences

        m_PreSources = theSentences

    End Sub

    ' <summary>
    ' The source language id
    ' </summary>
    Public Property SrcLangID() As Integer Implements IScanInfo.SrcLangID
        Get
            Return m_SrcLangID
        End Get
        Set(ByVal Value As Integer)
            m_SrcLangID = Value
        End Set
    End Property

    ' <summary>
    ' The source language sentence
    ' </summary>
    Public Property SrcSentence() As String Implements IScanInfo.SrcSentence
        Get
            Return m_SrcSentence
        End Get
        Set(ByVal Value As String)
            m_SrcSentence = Value
        End Set
    End Property

    ' <summary>
    ' The subject in which the translations belong
    ' </summary>
    Public Property Subject() As String Implements IInfo.Subject
        Get
            Return m_Subject
        End Get
        Set(ByVal Value As String)
            m_Subject = Value
        End Set
    End Property

    ' <summary>
    ' The target language id
    ' </summary>
    Public Property TgtLangID() As Integer Implements IScanInfo.TgtLangID
        Get
            Return m_TgtLangID
        End Get
        Set(ByVal Value As Integer)
            m_TgtLangID = Value
        End Set
    End Property

    ' <summary>
    ' Determines if wildcards should be processed
    ' </summary>
    Public Property UseWildcards() As Boolean Implements IScanInfo.UseWildcards
        Get
            Return m_UseWildcards
        End Get
        Set(ByVal Value As Boolean)
            m_UseWildcards = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns True only when ContextSize is at least 1. That requires both context arrays to be
    ''' non-null and to hold at least two sentences between them.
    ''' </summary>
    Public Function EvaluateForGuaranteedMatch() As Boolean
        If Me.ContextSize > 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Uses integer division of the combined pre and post counts by 2, which gives the average
    ''' context length per side. For example, 3 pre and 2 post sentences give 5 \ 2 = 2, while 1 pre
    ''' and 0 post give 0. If either array is Nothing the result is 0.
    ''' </summary>
    Public ReadOnly Property ContextSize As Integer
        Get
            Dim count As Integer = 0

            If Me.PreSourceSentences IsNot Nothing AndAlso Me.PostSourceSentences IsNot Nothing Then
                count = (Me.PreSourceSentences.Length + Me.PostSourceSentences.Length) \ 2
            End If
            Return count
        End Get
    End Property

    ''' <summary>
    ''' Marked XmlIgnore and not part of IScanInfo, so this value is lost when the object is
    ''' serialized or copied through the interface constructor.
    ''' </summary>
    <XmlIgnore>
    Public Property SrcSentenceIndex() As String
        Get
            Return m_SrcSentenceIndex
        End Get
        Set(ByVal value As String)
            m_SrcSentenceIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Like SrcSentenceIndex, this value exists only on this instance. It does not survive XML
    ''' serialization or the copy constructor.
    ''' </summary>
    <XmlIgnore>
    Public Property SrcSentenceWithRenumberedCodes() As String
        Get
            Return m_SrcSentenceWithRenumberedCodes
        End Get
        Set(ByVal value As String)
            m_SrcSentenceWithRenumberedCodes = value
        End Set
    End Property

End Class 'ScanInfo
End Namespace
