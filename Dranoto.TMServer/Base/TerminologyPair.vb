Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Design
Imports System.Globalization

Namespace Base


    ''' <summary>
    ''' Represents a pair source/target of terminology. There is not a complete definition 
    ''' for the pair, meaning that is missing the relation type, each concrete engine has 
    ''' to complete the definition.
    ''' </summary>
    ''' <remarks>
    ''' The object model is conceived to hold terminology with much information and several 
    ''' relation types. We are breaking the information in the terms/translations tables 
    ''' in two parts. The one element with information exclusive of the terminology, in a 
    ''' pair terminology/language, including the DateStamp and the user that did the last 
    ''' change. The other element has information of all the relation between the different 
    ''' items, it tells what kind of relation is (i.e. is a translation , or a context 
    ''' information, etc...) and the ID of the elements that have been related.
    ''' In this TMServer version we only store translation relations, so a pair source/target 
    ''' creates in the DB a language element (the source and the target) and a translation 
    ''' relation element. 
    ''' </remarks>
    <Serializable()> _
    <XmlRoot("terminologyPair", [Namespace]:="http://www.dranoto.com/schema/TMServer", IsNullable:=True)> _
    <Guid("D0A11853-AB7F-48d2-A725-73859B50A615")> _
    <ComVisible(True)> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("Dranoto_TMServer_Base.TerminologyPair")> _
    Public Class TerminologyPair
        Implements ITerminologyPair

#Region "Constructors"
        Public Sub New()

        End Sub

#End Region

#Region "Attributes"
        Protected m_RelationID As Integer
        Protected m_DateStamp As DateTime
        ''' <summary>
        ''' Defaults to a translation relation, the only kind this pair describes until an engine
        ''' sets otherwise.
        ''' </summary>
        Protected m_RelationToken As String = "translation"
        Protected m_RelationTypeID As Integer
        ''' <summary>
        ''' Both lemmas start as Nothing. ToString needs both of them set.
        ''' </summary>
        Protected m_SrcLemma As Dranoto.TMServer.Base.Lemma
        Protected m_UserNick As String = ""
        Protected m_TgtLemma As Dranoto.TMServer.Base.Lemma

#End Region

#Region "Properties"

        ''' <summary>
        ''' Unique identifier for this relation in the relation table.
        ''' </summary>
        Public Property RelationID() As Integer
            Get
                Return m_RelationID
            End Get
            Set(ByVal value As Integer)
                m_RelationID = value
            End Set
        End Property

        ''' <summary>
        ''' Time in which this change in the relation took place.
        ''' </summary>
        Public Property DateStamp() As DateTime Implements ITerminologyPair.DateStamp
            Get
                Return m_DateStamp
            End Get
            Set(ByVal value As DateTime)
                m_DateStamp = value
            End Set
        End Property

        ''' <summary>
        ''' String that identify the relation (i.e. "a translation relation").
        ''' </summary>
        Public Property RelationToken() As String Implements ITerminologyPair.RelationToken
            Get
                Return m_RelationToken
            End Get
            Set(ByVal value As String)
                m_RelationToken = value
            End Set
        End Property

        ''' <summary>
        ''' ID for this type of relation (i.e. translation, cultural shortcut, 
        ''' definition, etc).
        ''' </summary>
        Public Property RelationTypeID() As Integer
            Get
                Return m_RelationTypeID
            End Get
            Set(ByVal value As Integer)
                m_RelationTypeID = value
            End Set
        End Property

        ''' <summary>
        ''' Nick of the latest user that modified this pair (and hence this version 
        ''' of the same).
        ''' </summary>
        <XmlElement(isNullable:=True)> _
        Public Property UserNick() As String Implements ITerminologyPair.UserNick
            Get
                Return m_UserNick
            End Get
            Set(ByVal value As String)
                m_UserNick = value
            End Set
        End Property

        ''' <summary>
        ''' Target lemmata in the pair.
        ''' </summary>
        ''' <remarks>Language element for the target lemma, see <see cref="TerminologyRelation">TerminologyRelation</see>
        ''' for more information about relation and language elements.</remarks>
        Public Property TgtLemma() As Lemma Implements ITerminologyPair.TgtLemma
            Get
                Return m_TgtLemma
            End Get
            Set(ByVal value As Lemma)
                m_TgtLemma = value
            End Set
        End Property

        ''' <summary>
        ''' Source lemmata in the pair.
        ''' </summary>
        ''' <remarks>Language element for the source lemma, see <see cref="TerminologyRelation">TerminologyRelation</see>
        ''' for more information about relation and language elements.</remarks>
        Public Property SrcLemma() As Lemma Implements ITerminologyPair.SrcLemma
            Get
                Return m_SrcLemma
            End Get
            Set(ByVal value As Lemma)
                m_SrcLemma = value
            End Set
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' Converts this object in a string with the information of the terminology described 
        ''' in this object.
        ''' </summary>
        ''' <remarks>
        ''' It also concatenates the ID of the first target lemmata, enclosed between 
        ''' brackets.</remarks>
        Public Overrides Function ToString() As String
            ' Invariant culture keeps the date and IDs formatted the same on every machine.
            Return "DateStamp: " + DateStamp.ToString(CultureInfo.InvariantCulture) + System.Environment.NewLine + _
                "RelationToken: " + RelationToken + " | RelationTypeID: " + RelationTypeID.ToString(CultureInfo.InvariantCulture) + System.Environment.NewLine + _
                "---" + System.Environment.NewLine + "SrcLemma: " + SrcLemma.ToString + System.Environment.NewLine + _
                "---" + System.Environment.NewLine + "TgtLemma: " + TgtLemma.ToString + System.Environment.NewLine + _
                "---" + System.Environment.NewLine + "UserNick: " + UserNick + System.Environment.NewLine + _
                "TerminologyPair.HashCode: " & GetHashCode()
        End Function

        ''' <summary>
        ''' Builds a hash code using the value of the information this object holds of the 
        ''' terminology pair. 
        ''' It doesn't use the RelationID to build it.
        ''' </summary>
        ''' <returns>An integer with the hash code.</returns>
        Public Overrides Function GetHashCode() As Integer
            Dim hash As Integer = 0

            ' Built from DateStamp, RelationToken, UserNick and both lemmas. RelationID and
            ' RelationTypeID are left out, so pairs that differ only in those hash alike. Members
            ' that are Nothing are skipped.
            hash = DateStamp.GetHashCode()
            If Not RelationToken Is Nothing Then hash = hash Xor RelationToken.GetHashCode()
            If Not UserNick Is Nothing Then hash = hash Xor UserNick.GetHashCode()
            If Not SrcLemma Is Nothing Then hash = hash Xor SrcLemma.GetHashCode()
            If Not TgtLemma Is Nothing Then hash = hash Xor TgtLemma.GetHashCode()

            Return hash
        End Function

        ''' <summary>
        ''' Compares the current object with other distinct to NULL, comparing the values
        ''' that build the hash code to determine if they are the same.
        ''' </summary>
        ''' <param name="obj">Object to compare with</param>
        ''' <returns>True if the objects are the same, False in other case or if the 
        ''' object to compare with is different.</returns>
        Public Overrides Function Equals(ByVal obj As [Object]) As Boolean
            Dim pair As TerminologyPair

            If obj Is Nothing OrElse obj.GetType IsNot GetType(TerminologyPair) Then
                Return False
            End If
            pair = CType(obj, TerminologyPair)
            ' RelationID and RelationTypeID are left out, as in GetHashCode.
            Return pair.DateStamp = DateStamp AndAlso String.Equals(pair.RelationToken, RelationToken) AndAlso _
                String.Equals(pair.UserNick, UserNick) AndAlso Object.Equals(pair.SrcLemma, SrcLemma) AndAlso _
                Object.Equals(pair.TgtLemma, TgtLemma)
        End Function

#End Region

    End Class
End Namespace
