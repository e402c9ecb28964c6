Imports System.Xml.Serialization
Imports Dranoto.TMServer.Design

Namespace Base
''' <summary>
''' A term entry with its project and file context. LangID is derived from PrimaryLang and SubLang
''' and, being read-only, is not written to XML.
''' </summary>
<System.Serializable()> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("Dranoto_TMServer_Base.Lemma")> _
<System.Runtime.InteropServices.Guid("CE497E1E-0902-4b72-B785-89A74A15E8B9")> _
<System.Runtime.InteropServices.ComVisible(True)> _
<XmlRootAttribute(ElementName:="lemma", IsNullable:=True, Namespace:="http://www.dranoto.com/schema/TMServer")> _
Public Class Lemma
    Implements ILemma

#Region "Fields"
    ''' <summary>
    ''' Lemma holds a term's text, its language parts, its source and checked flags, and its project
    ''' and file identifiers in plain fields whose setters do no validation. LangID is never stored;
    ''' every read rebuilds it from PrimaryLang and SubLang through the enum overload of
    ''' Language.MakeLangID, which does no range check. Equals and GetHashCode both go through that
    ''' packed LangID and the same set of scalar and string fields, so the two stay consistent.
    ''' ToString in turn calls GetHashCode. The Attributes dictionary hangs off the lemma, but only
    ''' the dictionary's own Equals and GetHashCode look at it.
    ''' </summary>
    Protected m_Id As Int32
    Protected m_PrimaryLang As PrimaryLangID
    Protected m_SubLang As SubLangID
    ''' <summary>
    ''' Starts as "" so a new lemma has text to hash and print. The setter still accepts Nothing,
    ''' and the hash and Equals code allow for it.
    ''' </summary>
    Protected m_Lemma As String = ""
    Protected m_IsSource As Boolean
    Protected m_IsChecked As Boolean
    Protected m_PrjID As Int32
    Protected m_FileID As Int32
    ''' <summary>
    ''' Starts as an empty dictionary. The setter accepts Nothing, and GetHashCode and Equals ignore
    ''' attributes entirely.
    ''' </summary>
    Protected m_Attributes As New LemmaAttributeDictionary
    ''' <summary>
    ''' Both project strings also start as "". Only after a caller assigns Nothing does IsNullable
    ''' come into play.
    ''' </summary>
    Protected m_PrjTitle As String = ""
    Protected m_PrjFilename As String = ""
#End Region

#Region "Properties"

    ''' <summary>
    ''' FileID, PrjID, IsChecked, IsSource and Id are plain values. Each one takes part in both
    ''' Equals and GetHashCode, so changing one changes the lemma's identity in any hashed
    ''' collection.
    ''' </summary>
    Public Property FileID() As Int32 Implements ILemma.FileID
        Get
            Return Me.m_FileID
        End Get
        Set(ByVal Value As Int32)
            Me.m_FileID = Value
        End Set
    End Property
    Public Property PrjID() As Int32 Implements ILemma.PrjID
        Get
            Return Me.m_PrjID
        End Get
        Set(ByVal Value As Int32)
            Me.m_PrjID = Value
        End Set
    End Property
    Public Property IsChecked() As Boolean Implements ILemma.IsChecked
        Get
            Return Me.m_IsChecked
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IsChecked = Value
        End Set
    End Property
    Public Property IsSource() As Boolean Implements ILemma.IsSource
        Get
            Return Me.m_IsSource
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IsSource = Value
        End Set
    End Property
    ''' <summary>
    ''' The text is written as an XML attribute named Lemma on the lemma element, not as a child
    ''' element.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property Lemma() As String
        Get
            Return Me.m_Lemma
        End Get
        Set(ByVal Value As String)
            Me.m_Lemma = Value
        End Set
    End Property
    ''' <summary>
    ''' SubLang and PrimaryLang are stored apart. Setting either one changes LangID on its next
    ''' read, e.g. SubLang 2 with PrimaryLang 7 gives 2 * 1024 Or 7 = 2055.
    ''' </summary>
    Public Property SubLang() As SubLangID Implements ILemma.SubLang
        Get
            Return Me.m_SubLang
        End Get
        Set(ByVal Value As SubLangID)
            Me.m_SubLang = Value
        End Set
    End Property
    Public Property PrimaryLang() As PrimaryLangID Implements ILemma.PrimaryLang
        Get
            Return Me.m_PrimaryLang
        End Get
        Set(ByVal Value As PrimaryLangID)
            Me.m_PrimaryLang = Value
        End Set
    End Property
    Public Property Id() As Int32 Implements ILemma.Id
        Get
            Return Me.m_Id
        End Get
        Set(ByVal Value As Int32)
            Me.m_Id = Value
        End Set
    End Property
    ''' <summary>
    ''' Recomputed on every read with Language.MakeLangID; PrimaryLang 7 and SubLang 1 give 1031.
    ''' </summary>
    Public ReadOnly Property LangID() As Integer
        Get
            Return Language.MakeLangID(Me.PrimaryLang, Me.SubLang)
        End Get
    End Property
    ''' <summary>
    ''' The getter hands out the live dictionary, so callers add attributes to it directly.
    ''' Assigning a new dictionary replaces the reference outright.
    ''' </summary>
    Public Property Attributes() As LemmaAttributeDictionary Implements ILemma.Attributes
        Get
            Return Me.m_Attributes
        End Get
        Set(ByVal Value As LemmaAttributeDictionary)
            Me.m_Attributes = Value
        End Set
    End Property
    ''' <summary>
    ''' IsNullable makes a Nothing title serialize as an empty element marked xsi:nil instead of
    ''' being omitted.
    ''' </summary>
    <XmlElement(IsNullable:=True)> _
    Public Property PrjTitle() As String Implements ILemma.PrjTitle
        Get
            Return Me.m_PrjTitle
        End Get
        Set(ByVal Value As String)
            Me.m_PrjTitle = Value
        End Set
    End Property
    <XmlElement(IsNullable:=True)> _
    Public Property PrjFilename() As String Implements ILemma.PrjFilename
        Get
            Return Me.m_PrjFilename
        End Get
        Set(ByVal Value As String)
            Me.m_PrjFilename = Value
        End Set
    End Property
#End Region

#Region "Overrides"
    ''' <summary>
    ''' Equality compares the fields that GetHashCode uses and requires the exact type Lemma.
    ''' Attributes play no part, so lemmas that differ only in attributes compare equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim Lemma As Lemma
        Dim Result As Boolean

        ' GetType Is demands the exact type, so a subclass never matches even when every field is
        ' equal.
        If Not obj Is Nothing AndAlso obj.GetType() Is GetType(Lemma) Then
            Lemma = DirectCast(obj, Lemma)
            ' Language is compared as the packed LangID. Two lemmas whose PrimaryLang and SubLang
            ' pairs give the same number count as equal.
            If Lemma.FileID = Me.FileID AndAlso Lemma.IsSource = Me.IsSource AndAlso _
               Lemma.IsChecked = Me.IsChecked AndAlso Lemma.LangID = Me.LangID AndAlso _
               Lemma.Id = Me.Id AndAlso Lemma.PrjID = Me.PrjID AndAlso _
               String.Equals(Lemma.Lemma, Me.Lemma) AndAlso String.Equals(Lemma.PrjFilename, Me.PrjFilename) AndAlso _
               String.Equals(Lemma.PrjTitle, Me.PrjTitle) Then
                Result = True
            End If
        End If

        Return Result
    End Function

    ''' <summary>
    ''' XOR of the scalar fields and the non-Nothing strings. Field order does not matter, and a
    ''' Nothing string contributes nothing.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        ' XOR cancels equal values, e.g. FileID 5 and Id 5 with every other scalar 0 and both
        ' flags False give a hash of 0. A Boolean hashes to 1 for True and 0 for False.
        Dim HashCode As Integer = Me.FileID.GetHashCode _
                                  Xor Me.IsSource.GetHashCode _
                                  Xor Me.IsChecked.GetHashCode _
                                  Xor Me.LangID.GetHashCode _
                                  Xor Me.Id.GetHashCode _
                                  Xor Me.PrjID.GetHashCode

        ' The same cancelling applies to the strings, so a PrjTitle equal to PrjFilename drops out
        ' of the hash altogether.
        If Not Me.Lemma Is Nothing Then
            HashCode = HashCode Xor Me.Lemma.GetHashCode()
        End If
        If Not Me.PrjFilename Is Nothing Then
            HashCode = HashCode Xor Me.PrjFilename.GetHashCode()
        End If
        If Not Me.PrjTitle Is Nothing Then
            HashCode = HashCode Xor Me.PrjTitle.GetHashCode()
        End If
        Return HashCode
    End Function

    ''' <summary>
    ''' Builds a five-line text dump of every field that Equals and GetHashCode use, with numbers in
    ''' invariant culture. It ends with the current hash, which changes whenever any hashed field
    ''' changes.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Nothing strings concatenate as empty text.
        Dim Result As String = "FileID: " & Me.FileID.ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                                            " | IsSource: " & Me.IsSource.ToString & System.Environment.NewLine & _
                                            "IsChecked: " & Me.IsChecked.ToString & _
                                            " | LangID: " & Me.LangID.ToString(System.Globalization.CultureInfo.InvariantCulture) & System.Environment.NewLine & _
                                            "Id: " & Me.Id.ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                                            " | Lemma: " & Me.Lemma & System.Environment.NewLine & _
                                            "PrjFilename: " & Me.PrjFilename & _
                                            " | PrjID: " & Me.PrjID.ToString(System.Globalization.CultureInfo.InvariantCulture) & System.Environment.NewLine & _
                                            "PrjTitle: " & Me.PrjTitle & _
                                            " | Lemma.HashCode: " & Me.GetHashCode

        Return Result
    End Function
#End Region

End Class
End Namespace
