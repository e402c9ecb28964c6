Imports System

Imports System.Xml.Serialization
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports Dranoto.TMServer.Design

Namespace Base
''' <summary>
''' One scored result of a scan, sortable by Score. It serializes to the TMServer XML namespace and
''' is exposed to COM under the fixed Guid and ProgId.
''' </summary>
<Serializable()>
<XmlRoot(ElementName:="ScanMatch", Namespace:="http://www.dranoto.com/schema/TMServer", IsNullable:=True)>
<Guid("A3F025A5-A85E-423a-87D0-C61583534F58"), ClassInterface(ClassInterfaceType.None), ComVisible(True)>
<ProgId("Dranoto_TMServer_Base.ScanMatch")>
Public Class ScanMatch
    Implements Dranoto.TMServer.Design.IScanMatch, IComparable, Dranoto.TMServer.Design.IMatch

#Region " Private Members "
    ''' <summary>
    ''' Strings start as String.Empty. DateTime fields keep the DateTime default value until set.
    ''' </summary>
    Protected m_IsDeleted As Boolean
    ''' <summary>
    ''' Every field below except m_Score appears in both Equals and GetHashCode, so a new field must
    ''' be added to both together. A field that is hashed but not compared would let equal matches
    ''' hash differently.
    ''' </summary>
    Protected m_IsFoundAsWholeMdbSentence As Boolean
    Protected m_IsGuaranteed As Boolean
    Protected m_Client As String = String.Empty
    ''' <summary>
    ''' An unset stamp stays at DateTime.MinValue. ToString prints that value rather than a blank,
    ''' and Equals treats two unset stamps as equal.
    ''' </summary>
    Protected m_SrcDateStamp As DateTime
    Protected m_SrcUserNick As String = String.Empty
    Protected m_Subject As String = String.Empty
    Protected m_TgtDateStamp As DateTime
    Protected m_TgtUserNick As String = String.Empty
    ''' <summary>
    ''' Defaults to 0.0, so an unscored match sorts alongside real zero scores in CompareTo.
    ''' </summary>
    Protected m_Score As Double
    Protected m_PrjFileID As Integer
    Protected m_PrjFilename As String = String.Empty
    Protected m_PrjRowID As String = String.Empty
    Protected m_PrjID As Integer
    Protected m_PrjTitle As String = String.Empty
    Protected m_IsRepaired As Boolean
    Protected m_SrcSentence As String = String.Empty
    Protected m_SrcFound As String = String.Empty
    Protected m_SrcTranslationID As Integer
    Protected m_IsSrcSrc As Boolean
    Protected m_SrcSought As String = String.Empty
    Protected m_SrcPrimaryLangID As Short
    Protected m_SrcSubLangID As Short
    Protected m_TgtSentence As String = String.Empty
    Protected m_TgtFound As String = String.Empty
    Protected m_TgtTranslationID As Integer
    Protected m_IsTgtSrc As Boolean
    Protected m_TgtProposed As String = String.Empty
    Protected m_TgtPrimaryLangID As Short
    Protected m_TgtSubLangID As Short
#End Region

    ''' <summary>
    ''' IScanMatch.IsDeleted and IMatch.IsDeleted both map to this one property, so a write through
    ''' either interface shows through the other. The same holds for every property that lists both
    ''' interfaces.
    ''' </summary>
    Public Property IsDeleted() As Boolean Implements IScanMatch.IsDeleted, IMatch.IsDeleted
        Get
            Return m_IsDeleted
        End Get
        Set(ByVal Value As Boolean)
            m_IsDeleted = Value
        End Set
    End Property
    Public Property IsFoundAsWholeMdbSentence() As Boolean Implements IScanMatch.IsFoundAsWholeMdbSentence, IMatch.IsFoundAsWholeMdbSentence
        Get
            Return m_IsFoundAsWholeMdbSentence
        End Get
        Set(ByVal Value As Boolean)
            m_IsFoundAsWholeMdbSentence = Value
        End Set
    End Property
    Public Property IsGuaranteed() As Boolean Implements IScanMatch.IsGuaranteed, IMatch.IsGuaranteed
        Get
            Return m_IsGuaranteed
        End Get
        Set(ByVal Value As Boolean)
            m_IsGuaranteed = Value
        End Set
    End Property
    ''' <summary>
    ''' Listed only on IScanMatch. In this class IMatch maps only flags, dates and the two project
    ''' numbers, so a caller holding an IMatch cannot reach the translation IDs, language IDs or any
    ''' text.
    ''' </summary>
    Public Property SrcTranslationID() As Integer Implements IScanMatch.SrcTranslationID
        Get
            Return m_SrcTranslationID
        End Get
        Set(ByVal Value As Integer)
            m_SrcTranslationID = Value
        End Set
    End Property

    ''' <summary>
    ''' IsNullable makes XmlSerializer write a Nothing value as an empty element marked xsi:nil and
    ''' read it back as Nothing, so a Nothing Client survives a round trip unchanged.
    ''' </summary>
    <XmlElement(IsNullable:=True)>
    Public Property Client As String Implements IScanMatch.Client
        Get
            Return m_Client
        End Get
        Set(ByVal Value As String)
            m_Client = Value
        End Set
    End Property
    ''' <summary>
    ''' DateTime is a value type, so it is always serialized; an unset stamp is written as
    ''' DateTime.MinValue rather than left out.
    ''' </summary>
    Public Property SrcDateStamp() As DateTime Implements IScanMatch.SrcDateStamp, IMatch.SrcDateStamp
        Get
            Return m_SrcDateStamp
        End Get
        Set(ByVal Value As DateTime)
            m_SrcDateStamp = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property SrcUserNick() As String Implements IScanMatch.SrcUserNick
        Get
            Return m_SrcUserNick
        End Get
        Set(ByVal Value As String)
            m_SrcUserNick = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property Subject As String Implements IScanMatch.Subject
        Get
            Return m_Subject
        End Get
        Set(ByVal Value As String)
            m_Subject = Value
        End Set
    End Property

    Public Property TgtDateStamp() As DateTime Implements IScanMatch.TgtDateStamp, IMatch.TgtDateStamp
        Get
            Return m_TgtDateStamp
        End Get
        Set(ByVal Value As DateTime)
            m_TgtDateStamp = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property TgtUserNick() As String Implements IScanMatch.TgtUserNick
        Get
            Return m_TgtUserNick
        End Get
        Set(ByVal Value As String)
            m_TgtUserNick = Value
        End Set
    End Property
    ''' <summary>
    ''' Score is not on IScanMatch or IMatch, so COM callers going through those interfaces cannot
    ''' read it. It is the only field CompareTo uses and the only field GetHashCode and Equals
    ''' ignore.
    ''' </summary>
    Public Property Score() As Double
        Get
            Return m_Score
        End Get
        Set(ByVal Value As Double)
            m_Score = Value
        End Set
    End Property
    ''' <summary>
    ''' No range check is done. Zero is both the default and a value that can be stored, so an unset
    ''' ID cannot be told apart from ID 0.
    ''' </summary>
    Public Property PrjFileID() As Integer Implements IScanMatch.PrjFileID, IMatch.PrjFileID
        Get
            Return m_PrjFileID
        End Get
        Set(ByVal Value As Integer)
            m_PrjFileID = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property PrjFileName() As String Implements IScanMatch.PrjFileName
        Get
            Return m_PrjFilename
        End Get
        Set(ByVal Value As String)
            m_PrjFilename = Value
        End Set
    End Property

    ''' <summary>
    ''' Without IsNullable, a Nothing PrjRowID is left out of the XML. On deserialization the new
    ''' instance keeps its String.Empty initializer, so Nothing comes back as an empty string, and
    ''' the copy no longer equals the original under String.Equals.
    ''' </summary>
    Public Property PrjRowID() As String Implements IScanMatch.PrjRowID
        Get
            Return m_PrjRowID
        End Get
        Set(ByVal Value As String)
            m_PrjRowID = Value
        End Set
    End Property

    Public Property PrjID() As Integer Implements IScanMatch.PrjID, IMatch.PrjID
        Get
            Return m_PrjID
        End Get
        Set(ByVal Value As Integer)
            m_PrjID = Value
        End Set
    End Property

    <XmlElement(IsNullable:=True)>
    Public Property PrjTitle() As String Implements IScanMatch.PrjTitle
        Get
            Return m_PrjTitle
        End Get
        Set(ByVal Value As String)
            m_PrjTitle = Value
        End Set
    End Property

    Public Property IsRepaired() As Boolean Implements IScanMatch.IsRepaired, IMatch.IsRepaired
        Get
            Return m_IsRepaired
        End Get
        Set(ByVal Value As Boolean)
            m_IsRepaired = Value
        End Set
    End Property
    Public Property SrcPrimaryLangID() As Short Implements IScanMatch.SrcPrimaryLangID
        Get
            Return m_SrcPrimaryLangID
        End Get
        Set(ByVal Value As Short)
            m_SrcPrimaryLangID = Value
        End Set
    End Property
    ''' <summary>
    ''' SrcSentence and TgtSentence behave like PrjRowID in XML: a Nothing value comes back as
    ''' String.Empty after a round trip.
    ''' </summary>
    Public Property SrcSentence() As String Implements IScanMatch.SrcSentence
        Get
            Return m_SrcSentence
        End Get
        Set(ByVal Value As String)
            m_SrcSentence = Value
        End Set
    End Property
    <XmlElement(IsNullable:=True)>
    Public Property SrcFound() As String Implements IScanMatch.SrcFound
        Get
            Return m_SrcFound
        End Get
        Set(ByVal Value As String)
            m_SrcFound = Value
        End Set
    End Property
    ''' <summary>
    ''' IsSrcSrc and IsTgtSrc are independent flags, and either, both or neither may be True.
    ''' ToString prints both on one line.
    ''' </summary>
    Public Property IsSrcSrc() As Boolean Implements IScanMatch.IsSrcSrc
        Get
            Return m_IsSrcSrc
        End Get
        Set(ByVal Value As Boolean)
            m_IsSrcSrc = Value
        End Set
    End Property

  <XmlElement(IsNullable:=True)>
  Public Property SrcSought() As String Implements IScanMatch.SrcSought
        Get
            Return m_SrcSought
        End Get
        Set(ByVal Value As String)
            m_SrcSought = Value
        End Set
    End Property
    Public Property SrcSubLangID() As Short Implements IScanMatch.SrcSubLangID
        Get
            Return m_SrcSubLangID
        End Get
        Set(ByVal Value As Short)
            m_SrcSubLangID = Value
        End Set
    End Property
    Public Property TgtSentence() As String Implements IScanMatch.TgtSentence
        Get
            Return m_TgtSentence
        End Get
        Set(ByVal Value As String)
            m_TgtSentence = Value
        End Set
    End Property
    <XmlElement(IsNullable:=True)>
    Public Property TgtFound() As String Implements IScanMatch.TgtFound
        Get
            Return m_TgtFound
        End Get
        Set(ByVal Value As String)
            m_TgtFound = Value
        End Set
    End Property
    Public Property TgtTranslationID() As Integer Implements IScanMatch.TgtTranslationID
        Get
            Return m_TgtTranslationID
        End Get
        Set(ByVal Value As Integer)
            m_TgtTranslationID = Value
        End Set
    End Property
    Public Property IsTgtSrc() As Boolean Implements IScanMatch.IsTgtSrc
        Get
            Return m_IsTgtSrc
        End Get
        Set(ByVal Value As Boolean)
            m_IsTgtSrc = Value
        End Set
    End Property
    <XmlElement(IsNullable:=True)>
    Public Property TgtProposed() As String Implements IScanMatch.TgtProposed
        Get
            Return m_TgtProposed
        End Get
        Set(ByVal Value As String)
            m_TgtProposed = Value
        End Set
    End Property
    Public Property TgtPrimaryLangID() As Short Implements IScanMatch.TgtPrimaryLangID
        Get
            Return m_TgtPrimaryLangID
        End Get
        Set(ByVal Value As Short)
            m_TgtPrimaryLangID = Value
        End Set
    End Property
    Public Property TgtSubLangID() As Short Implements IScanMatch.TgtSubLangID
        Get
            Return m_TgtSubLangID
        End Get
        Set(ByVal Value As Short)
            m_TgtSubLangID = Value
        End Set
    End Property

#Region " IComparable Implementation Member Definitions "

    ''' <summary>
    ''' Orders by Score ascending. Any match sorts after Nothing, because comparing to Nothing
    ''' returns 1, and a non-ScanMatch throws ArgumentException. A highest-first order needs the
    ''' result reversed. Double.CompareTo places NaN below every other score.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If obj Is Nothing Then
            Return 1
        Else
            ' TypeOf also accepts subclasses, so a derived instance is compared by Score here even
            ' though Equals rejects it. A CompareTo result of 0 therefore implies nothing about
            ' Equals.
            If TypeOf obj Is ScanMatch Then
                Dim [o] As ScanMatch = CType(obj, ScanMatch)
                ' Two matches with the same Score compare as 0 even when their other fields
                ' differ.
                Return Me.Score.CompareTo([o].Score)
            Else
                ' No argument is formatted into this resource message, so the type that was passed
                ' in is not reported.
                Throw New ArgumentException(My.Resources.Exceptions.NotAScanMatchInstance)
            End If
        End If
    End Function

#End Region

    ''' <summary>
    ''' XOR of every field except Score, so the hash changes whenever a property changes. Do not
    ''' modify a match while it is a key in a hash-based collection. Fields with equal hashes cancel
    ''' each other out, so IsDeleted and IsGuaranteed both True hash the same as both False.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer

        ' Boolean hashes are 1 or 0, and an Integer's hash is its own value, so numeric fields
        ' cancel too. PrjFileID 5 with PrjID 5 gives 5 Xor 5 = 0, the same contribution as both
        ' being 0.
        Dim output As Integer = m_IsDeleted.GetHashCode Xor _
                                m_IsFoundAsWholeMdbSentence.GetHashCode Xor _
                                m_IsGuaranteed.GetHashCode Xor _
                                m_SrcDateStamp.GetHashCode Xor _
                                m_TgtDateStamp.GetHashCode Xor _
                                m_PrjFileID.GetHashCode Xor _
                                m_PrjID.GetHashCode Xor _
                                m_IsRepaired.GetHashCode Xor _
                                m_SrcTranslationID.GetHashCode Xor _
                                m_IsSrcSrc.GetHashCode Xor _
                                m_SrcPrimaryLangID.GetHashCode Xor _
                                m_SrcSubLangID.GetHashCode Xor _
                                m_TgtTranslationID.GetHashCode Xor _
                                m_IsTgtSrc.GetHashCode Xor _
                                m_TgtPrimaryLangID.GetHashCode Xor _
                                m_TgtSubLangID.GetHashCode

        ' Nothing strings contribute nothing to the hash, so Nothing and an empty string can
        ' produce different hashes.
        If m_Client IsNot Nothing Then output = output Xor m_Client.GetHashCode
        If m_SrcUserNick IsNot Nothing Then output = output Xor m_SrcUserNick.GetHashCode
        If m_Subject IsNot Nothing Then output = output Xor m_Subject.GetHashCode
        If m_TgtUserNick IsNot Nothing Then output = output Xor m_TgtUserNick.GetHashCode
        If m_PrjFilename IsNot Nothing Then output = output Xor m_PrjFilename.GetHashCode
        If m_PrjRowID IsNot Nothing Then output = output Xor m_PrjRowID.GetHashCode
        If m_PrjTitle IsNot Nothing Then output = output Xor m_PrjTitle.GetHashCode
        If m_SrcSentence IsNot Nothing Then output = output Xor m_SrcSentence.GetHashCode
        If m_SrcFound IsNot Nothing Then output = output Xor m_SrcFound.GetHashCode
        If m_TgtSentence IsNot Nothing Then output = output Xor m_TgtSentence.GetHashCode
        If m_TgtFound IsNot Nothing Then output = output Xor m_TgtFound.GetHashCode
        ' Equal strings cancel like equal numbers. SrcSentence and TgtSentence both holding
        ' "Hello" Xor to 0, the same as both being Nothing, so matches whose source and target
        ' text are identical add nothing to the hash from that pair.
        If m_TgtProposed IsNot Nothing Then output = output Xor m_TgtProposed.GetHashCode

        ' Collisions caused by these cancellations only slow down lookups, because Equals still
        ' decides identity in hash-based collections.
        Return output
    End Function

    ''' <summary>
    ''' The exact runtime type must be ScanMatch, so a subclass instance never equals a ScanMatch.
    ''' Equality compares the fields that GetHashCode uses, which means two matches that differ only
    ''' in Score are equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Nothing is checked first because calling GetType on Nothing would throw
        ' NullReferenceException.
        If obj Is Nothing OrElse obj.GetType IsNot GetType(ScanMatch) Then Return False
        ' The cast cannot fail here because the exact type was checked on the line above.
        Dim sm As ScanMatch = CType(obj, ScanMatch)
        ' AndAlso stops at the first field that differs. Shared String.Equals is ordinal and
        ' case-sensitive, treats two Nothing values as equal and treats Nothing against
        ' String.Empty as unequal. DateTime equality compares ticks only, so stamps with the same
        ' ticks but a different Kind are equal.
        Return sm.m_IsDeleted = m_IsDeleted AndAlso sm.m_IsFoundAsWholeMdbSentence = m_IsFoundAsWholeMdbSentence AndAlso _
            sm.m_IsGuaranteed = m_IsGuaranteed AndAlso sm.m_SrcDateStamp = m_SrcDateStamp AndAlso _
            sm.m_TgtDateStamp = m_TgtDateStamp AndAlso sm.m_PrjFileID = m_PrjFileID AndAlso sm.m_PrjID = m_PrjID AndAlso _
            sm.m_IsRepaired = m_IsRepaired AndAlso sm.m_SrcTranslationID = m_SrcTranslationID AndAlso _
            sm.m_IsSrcSrc = m_IsSrcSrc AndAlso sm.m_SrcPrimaryLangID = m_SrcPrimaryLangID AndAlso _
            sm.m_SrcSubLangID = m_SrcSubLangID AndAlso sm.m_TgtTranslationID = m_TgtTranslationID AndAlso _
            sm.m_IsTgtSrc = m_IsTgtSrc AndAlso sm.m_TgtPrimaryLangID = m_TgtPrimaryLangID AndAlso _
            sm.m_TgtSubLangID = m_TgtSubLangID AndAlso String.Equals(sm.m_Client, m_Client) AndAlso _
            String.Equals(sm.m_SrcUserNick, m_SrcUserNick) AndAlso String.Equals(sm.m_Subject, m_Subject) AndAlso _
            String.Equals(sm.m_TgtUserNick, m_TgtUserNick) AndAlso String.Equals(sm.m_PrjFilename, m_PrjFilename) AndAlso _
            String.Equals(sm.m_PrjRowID, m_PrjRowID) AndAlso String.Equals(sm.m_PrjTitle, m_PrjTitle) AndAlso _
            String.Equals(sm.m_SrcSentence, m_SrcSentence) AndAlso String.Equals(sm.m_SrcFound, m_SrcFound) AndAlso _
            String.Equals(sm.m_TgtSentence, m_TgtSentence) AndAlso String.Equals(sm.m_TgtFound, m_TgtFound) AndAlso _
            String.Equals(sm.m_TgtProposed, m_TgtProposed)

    End Function

    ''' <summary>
    ''' Human-readable dump that starts with a line break. Score and the booleans are formatted with
    ''' the current culture.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim output As String
        output = System.Environment.NewLine
        ' The & operator turns the Integer into text and turns a Nothing string into empty text,
        ' so building the dump does not throw when string fields are Nothing.
        output += "Sentence ID: " & m_SrcTranslationID & System.Environment.NewLine
        output += "Source sentence: " & m_SrcSentence & System.Environment.NewLine
        output += "Target sentence: " & m_TgtSentence & System.Environment.NewLine
        ' Booleans come out as the words True or False.
        output += "Source is source: " & m_IsSrcSrc & " | "
        output += "Target is source: " & m_IsTgtSrc & System.Environment.NewLine
        ' The invariant culture keeps the date text the same on every machine.
        output += "Source date: " & m_SrcDateStamp.ToString(CultureInfo.InvariantCulture) & " | "
        output += "Target date: " & m_TgtDateStamp.ToString(CultureInfo.InvariantCulture) & System.Environment.NewLine
        ' Score goes through a culture-dependent conversion, so 0.85 prints as 0,85 under a
        ' culture that uses a comma as the decimal separator. Parsing the dump back is therefore
        ' unreliable.
        output += "Score: " & m_Score & System.Environment.NewLine
        output += "Project title: " & m_PrjTitle & " | "
        output += "Filename: " & m_PrjFilename & System.Environment.NewLine
        ' These two lines use + with the properties instead of & with the fields. Because both
        ' operands are String, a Nothing Client or Subject still joins as empty text, the same
        ' result & would give.
        output += "Client: " + Me.Client + " | "
        output += "Subject: " + Me.Subject
        ' No NewLine follows Subject, so when several dumps are joined, each dump's leading
        ' NewLine acts as the separator between them.
        Return output
    End Function

End Class
End Namespace
