' Holds one project's translation pairs together with the project metadata that applies to all of
' them: client, subject, project id and title, duplicate policy and the two sentence-format flags.
' The pairs live in one shared array, m_Pairs. Pairs and SetPairs expose that array through the
' interface type. XmlSerializationPairs exposes the same array as concrete BaseTranslationPair for
' XML serialization. GetTranslationPair turns one array entry into a standalone TranslationPair
' and stamps the project metadata onto it. Count and ToString read the same array and treat a
' missing array as zero pairs.
Imports System
Imports System.Text
Imports System.Xml.Serialization
Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.InteropServices

Namespace Base
''' <summary>
''' With ClassInterfaceType.None, COM clients reach this class only through
''' IProjectTranslationPairs, under the given ProgId and Guid.
''' </summary>
<Serializable(), ComVisible(True)>
<ClassInterface(ClassInterfaceType.None)>
<XmlRoot(ElementName:="ProjectTranslationPairs", Namespace:="http://www.dranoto.com/schema/TMServer")>
<ProgId("Dranoto_TMServer_Base.ProjectTranslationPairs"), Guid("ACB1FC03-707D-4ca8-AF7D-DC862C9EA2FF")>
Public Class ProjectTranslationPairs
    Implements Dranoto.TMServer.Design.IProjectTranslationPairs

#Region " Constructors "
    Public Sub New()

    End Sub
#End Region

#Region " Private Members "
    ''' <summary>
    ''' The string fields start as String.Empty, but m_Pairs starts as Nothing until a pair array is
    ''' assigned.
    ''' </summary>
    Protected m_AllowDuplicates As Boolean
    Protected m_Client As String = String.Empty
    Protected m_IsSrcSrc As Boolean
    Protected m_IsTgtSrc As Boolean
    Protected m_PrjID As Integer
    Protected m_PrjTitle As String = String.Empty
    Protected m_Subject As String = String.Empty
    Protected m_Pairs As Dranoto.TMServer.Design.IBaseTranslationPair()
#End Region

#Region " IProjectTranslationPairs Members "
    ''' <summary>
    ''' XmlSerializer cannot serialize an array of interface type, so this property is skipped and
    ''' XmlSerializationPairs carries the pairs in XML instead.
    ''' </summary>
    <XmlIgnore()>
    Public Property Pairs() As Dranoto.TMServer.Design.IBaseTranslationPair() _
       Implements Dranoto.TMServer.Design.IProjectTranslationPairs.Pairs
        Get
            Return m_Pairs
        End Get
        Set(ByVal value() As Dranoto.TMServer.Design.IBaseTranslationPair)
            m_Pairs = value
        End Set
    End Property

    ''' <summary>
    ''' The getter builds a new BaseTranslationPair array from m_Pairs, casting each element. An
    ''' element of any other IBaseTranslationPair type makes the cast throw. The setter stores the
    ''' given array itself as m_Pairs.
    ''' </summary>
    Public Property XmlSerializationPairs() As BaseTranslationPair()
        Get
            If m_Pairs IsNot Nothing Then
                Dim output(m_Pairs.Length - 1) As BaseTranslationPair
                For i As Integer = 0 To m_Pairs.Length - 1
                    output(i) = CType(m_Pairs(i), BaseTranslationPair)
                Next
                Return output
            End If
            Return Nothing
        End Get
        Set(ByVal value As BaseTranslationPair())
            m_Pairs = value
        End Set
    End Property

    ''' <summary>
    ''' The array is marked [In] for COM marshaling. Only the array reference is stored, so later
    ''' changes the caller makes to that array's elements show through Pairs.
    ''' </summary>
    Public Sub SetPairs(<System.Runtime.InteropServices.[In]()> ByRef thePairs() As Dranoto.TMServer.Design.IBaseTranslationPair) Implements Dranoto.TMServer.Design.IProjectTranslationPairs.SetPairs

        m_Pairs = thePairs

    End Sub

    Public Property AllowDuplicates() As Boolean Implements Dranoto.TMServer.Design.IProjectTranslationPairs.AllowDuplicates
        Get
            Return m_AllowDuplicates
        End Get
        Set(ByVal Value As Boolean)
            m_AllowDuplicates = Value
        End Set
    End Property

    ' <summary>
    ' The Client to which the translations belong
    ' </summary>
    <XmlElement(IsNullable:=True)>
    Public Property Client() As String Implements Dranoto.TMServer.Design.IProjectTranslationPairs.Client
        Get
            Return m_Client
        End Get
        Set(ByVal Value As String)
            m_Client = Value
        End Set
    End Property


    ' <summary>
    ' If the pairs are in the SrcSrc mdb sentence format 
    ' (The SrcSentence column contains source terms, 
    ' the TgtSentence column contains pertinent source translations)
    ' </summary>
    Public Property IsSrcSrc() As Boolean Implements Dranoto.TMServer.Design.IProjectTranslationPairs.IsSrcSrc
        Get
            Return m_IsSrcSrc
        End Get
        Set(ByVal Value As Boolean)
            m_IsSrcSrc = Value
        End Set
    End Property

    ' <summary>
    ' If the mdb sentence is in the srctgt format 
    ' (The target sentence could be taken from the source text)
    ' </summary>
    ' <remarks>Only valid if the mdb sentences are guaranteed</remarks>
    Public Property IsTgtSrc() As Boolean Implements Dranoto.TMServer.Design.IProjectTranslationPairs.IsTgtSrc
        Get
            Return m_IsTgtSrc
        End Get
        Set(ByVal Value As Boolean)
            m_IsTgtSrc = Value
        End Set
    End Property

    ' <summary>
    ' The id of the project
    ' </summary>
    Public Property PrjID() As Integer Implements Dranoto.TMServer.Design.IProjectTranslationPairs.PrjID
        Get
            Return m_PrjID
        End Get
        Set(ByVal Value As Integer)
            m_PrjID = Value
        End Set
    End Property

    ' <summary>
    ' Represents the project's title
    ' </summary>
    <XmlElement(IsNullable:=True)>
    Public Property PrjTitle() As String Implements Dranoto.TMServer.Design.IProjectTranslationPairs.PrjTitle
        Get
            Return m_PrjTitle
        End Get
        Set(ByVal Value As String)
            m_PrjTitle = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property Subject() As String Implements Dranoto.TMServer.Design.IProjectTranslationPairs.Subject
        Get
            Return m_Subject
        End Get
        Set(ByVal Value As String)
            m_Subject = Value
        End Set
    End Property

    ''' <summary>
    ''' Pairs must already be set, because its bounds are read directly. An index outside the bounds
    ''' returns Nothing rather than throwing. For a 3-element array the bounds are 0..2, so Index 3
    ''' or -1 yields Nothing. Otherwise the wrapped pair is given copies of every project-level
    ''' setting, so it can be handled without this container.
    ''' </summary>
    Public Function GetTranslationPair(ByVal Index As Integer) As TranslationPair
        Dim result As TranslationPair = Nothing

        If Not (Index < Me.Pairs.GetLowerBound(0) OrElse Index > Me.Pairs.GetUpperBound(0)) Then
            result = New TranslationPair(Me.Pairs(Index))
            result.AllowDuplicates = Me.AllowDuplicates
            result.Client = Me.Client
            result.Subject = Me.Subject
            result.IsSrcSrc = Me.IsSrcSrc
            result.IsTgtSrc = Me.IsTgtSrc
            result.PrjID = Me.PrjID
            result.PrjTitle = Me.PrjTitle
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns 0 when no array has been assigned; otherwise returns the array length.
    ''' </summary>
    Public Function Count() As Integer

        If Me.Pairs IsNot Nothing AndAlso Me.Pairs.Length >= 0 Then Return Me.Pairs.Length
        Return 0

    End Function

#End Region

    ''' <summary>
    ''' Writes one labeled line per metadata field, printing "&lt;null&gt;" for string fields that
    ''' are Nothing. It then prints the pair count, which is 0 when Pairs is Nothing, and lists each
    ''' pair. Every element must be a BaseTranslationPair, because the loop variable has that type.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim tp As Dranoto.TMServer.Base.BaseTranslationPair
        Dim idx As Integer
        Dim appender As New StringBuilder()

        appender.Append("AllowDuplicates: ")
        appender.Append(Me.AllowDuplicates.ToString())
        appender.Append(Environment.NewLine)
        appender.Append("Client: ")
        If Me.Client Is Nothing Then
            appender.Append("<null>")
        Else
            appender.Append(Me.Client)
        End If
        appender.Append(Environment.NewLine)
        appender.Append("IsSrcSrc: ")
        appender.Append(Me.IsSrcSrc.ToString())
        appender.Append(Environment.NewLine)
        appender.Append("IsTgtSrc: ")
        appender.Append(Me.IsTgtSrc.ToString())
        appender.Append(Environment.NewLine)
        appender.Append("PrjID: ")
        appender.Append(Me.PrjID.ToString())
        appender.Append(Environment.NewLine)
        appender.Append("PrjTitle: ")
        If Me.PrjTitle Is Nothing Then
            appender.Append("<null>")
        Else
            appender.Append(Me.PrjTitle)
        End If
        appender.Append(Environment.NewLine)
        appender.Append("Subject: ")
        If Me.Subject Is Nothing Then
            appender.Append("<null>")
        Else
            appender.Append(Me.Subject)
        End If
        appender.Append(Environment.NewLine)
        appender.Append("Pair count: ")
        If Me.Pairs Is Nothing Then
            appender.Append("0")
        Else
            appender.Append(Me.Pairs.Length.ToString())
        End If
        appender.Append(Environment.NewLine)
        If Me.Pairs IsNot Nothing Then
            appender.Append(Environment.NewLine)
            ' Pairs are numbered from 1. A blank line separates consecutive pairs but is not added
            ' after the last one. With 2 pairs the output is "Pair 1", pair 1's text, a blank
            ' line, then "Pair 2" and pair 2's text.
            For Each tp In Me.Pairs
                idx += 1
                appender.Append("Pair " + idx.ToString())
                appender.Append(Environment.NewLine)
                appender.Append(tp.ToString())
                If idx < Me.Pairs.Length Then
                    appender.Append(Environment.NewLine)
                    appender.Append(Environment.NewLine)
                End If
            Next tp
        End If
        Return appender.ToString()
    End Function

End Class 'ProjectTranslationPairs
End Namespace
