' Stores one terminology category: its numeric id, display name, token and attribute type. It
' implements ICategory so that COM clients, which get no class interface, and XML callers can use
' it. The XML root element is named category and may be written as nil.
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

Namespace Base
<Serializable(), _
ComVisible(True), _
Guid("B3F8F8F8-283A-41f0-AB0E-583064C31BD2"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("Dranoto_TMServer_Base.Category"), _
XmlRoot(ElementName:="category", IsNullable:=True, Namespace:="http://www.tmvendor.example/schema/TMServer")> _
Public Class Category
    Implements Dranoto.TMServer.Design.ICategory

    ''' <summary>
    ''' Holds the category's attribute kind; because the property is XmlIgnore, it is neither
    ''' written nor read in XML.
    ''' </summary>
    Protected m_AttributeType As TerminologyAttributeType
    Protected m_CategoryID As Integer
    Protected m_Name As String
    Protected m_Token As String

    ''' <summary>
    ''' After XML deserialization this keeps the enum's default value, whatever was serialized
    ''' before.
    ''' </summary>
    <XmlIgnore()> _
    Public Property AttributeType() As TerminologyAttributeType Implements Design.ICategory.AttributeType
        Get
            Return Me.m_AttributeType
        End Get
        Set(ByVal Value As TerminologyAttributeType)
            Me.m_AttributeType = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads 0 until it is assigned.
    ''' </summary>
    Public Property CategoryID() As Integer Implements Design.ICategory.CategoryID
        Get
            Return Me.m_CategoryID
        End Get
        Set(ByVal Value As Integer)
            Me.m_CategoryID = Value
        End Set
    End Property
    ''' <summary>
    ''' Name and Token start as Nothing and accept any string, including Nothing.
    ''' </summary>
    Public Property Name() As String Implements Design.ICategory.Name
        Get
            Return Me.m_Name
        End Get
        Set(ByVal Value As String)
            Me.m_Name = Value
        End Set
    End Property

    Public Property Token() As String Implements Design.ICategory.Token
        Get
            Return Me.m_Token
        End Get
        Set(ByVal Value As String)
            Me.m_Token = Value
        End Set
    End Property
End Class
End Namespace
