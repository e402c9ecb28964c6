' Mirrors one row of the relation table: which relation, of which type, between which source and
' target lemma, when it last changed, by whom and with what permission level. TerminologyPair
' carries whole Lemma objects, but this class carries only their integer IDs. Every property
' passes straight through to a protected field. The XmlElement attributes fix each element's name
' and namespace for XmlSerializer.
Imports System.Xml.Serialization

Namespace Base


    ''' <summary>
    ''' Class that represent the rows of the relation table (translation table)
    ''' </summary>
    <Serializable()> _
    Public Class TerminologyRelation

#Region "Attributes"
        ''' <summary>
        ''' The constructor sets none of these, so all fields start at their type defaults: the IDs
        ''' and PermissionLevel at 0, DateStamp at DateTime.MinValue, and UserNick at Nothing.
        ''' </summary>
        Protected m_relationID As Integer
        Protected m_relationTypeID As Integer
        Protected m_srcLemmaID As Integer
        Protected m_tgtLemmaID As Integer
        Protected m_dateStamp As DateTime
        Protected m_userNick As String
        Protected m_permissionLevel As Integer
#End Region

#Region "Properties"

        ''' <summary>
        ''' The class has no XmlRoot namespace, so this explicit Namespace is what places each
        ''' element in the TMServer schema namespace. IsNullable False fits value types, which
        ''' cannot be Nothing.
        ''' </summary>
        <XmlElement(Elementname:="RelationID", IsNullable:=False, [Namespace]:="http://www.dranoto.com/schema/TMServer")> _
        Public Property RelationID() As Integer
            Get
                Return m_relationID
            End Get
            Set(ByVal value As Integer)
                m_relationID = value
            End Set
        End Property
        <XmlElement(Elementname:="RelationTypeID", IsNullable:=False, [Namespace]:="http://www.dranoto.com/schema/TMServer")> _
        Public Property RelationTypeID() As Integer
            Get
                Return m_relationTypeID
            End Get
            Set(ByVal value As Integer)
                m_relationTypeID = value
            End Set
        End Property
        <XmlElement(Elementname:="SrcLemmaID", IsNullable:=False, [Namespace]:="http://www.dranoto.com/schema/TMServer")> _
        Public Property SrcLemmaID() As Integer
            Get
                Return m_srcLemmaID
            End Get
            Set(ByVal value As Integer)
                m_srcLemmaID = value
            End Set
        End Property
        <XmlElement(Elementname:="TgtLemmaID", IsNullable:=False, [Namespace]:="http://www.dranoto.com/schema/TMServer")> _
        Public Property TgtLemmaID() As Integer
            Get
                Return m_tgtLemmaID
            End Get
            Set(ByVal value As Integer)
                m_tgtLemmaID = value
            End Set
        End Property
        <XmlElement(Elementname:="DateStamp", IsNullable:=False, [Namespace]:="http://www.dranoto.com/schema/TMServer")> _
        Public Property DateStamp() As DateTime
            Get
                Return m_dateStamp
            End Get
            Set(ByVal value As DateTime)
                m_dateStamp = value
            End Set
        End Property
        ''' <summary>
        ''' The only nullable element: a Nothing nick is written as an xsi:nil element instead of
        ''' being dropped.
        ''' </summary>
        <XmlElement(Elementname:="UserNick", IsNullable:=True, [Namespace]:="http://www.dranoto.com/schema/TMServer")> _
        Public Property UserNick() As String
            Get
                Return m_userNick
            End Get
            Set(ByVal value As String)
                m_userNick = value
            End Set
        End Property
        <XmlElement(Elementname:="PermissionLevel", IsNullable:=False, [Namespace]:="http://www.dranoto.com/schema/TMServer")> _
        Public Property PermissionLevel() As Integer
            Get
                Return m_permissionLevel
            End Get
            Set(ByVal value As Integer)
                m_permissionLevel = value
            End Set
        End Property

#End Region

#Region "Constructors"
        ''' <summary>
        ''' XmlSerializer needs this public parameterless constructor to rebuild instances.
        ''' </summary>
        Public Sub New()
        End Sub
#End Region

    End Class
End Namespace
