Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Design

Namespace Base

    ''' <summary>
    ''' Represents the type of a terminology attribute. For each terminology atributte 
    ''' this class represent its type 
    ''' </summary>
    <Serializable()> _
    <XmlRoot("terminologyAttributeType", IsNullable:=True, [Namespace]:="http://www.dranoto.com/schema/TMServer")> _
    <Guid("5B0C70DE-C1F5-4ee2-B910-98BD900C7DCD")> _
    <ProgId("Dranoto_TMServer_Base.TerminologyAttributeType")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ComVisible(True)> _
    Public Class TerminologyAttributeType
        Implements ITerminologyAttributeType

#Region "Constructors"

        ''' <summary>
        ''' Token starts empty rather than Nothing, so Add into the dictionary doesn't fail on a
        ''' null key. The empty array keeps HasCategoryValues False.
        ''' </summary>
        Public Sub New()
            m_Name = ""
            m_Token = ""
            Me.m_CategoryValues = {}
            Me.m_ID = 0
        End Sub

#End Region

        Protected m_ID As Integer

#Region "Properties"

        ''' <summary>
        ''' This property informs if this type of Attribute has a list of 
        ''' category values.
        ''' </summary>
        Public ReadOnly Property HasCategoryValues() As Boolean Implements ITerminologyAttributeType.HasCategoryValues
            Get
                ' True only for Enumerated types with at least one category. Categories set on any
                ' other data type are ignored here.
                If DataType = AttributeDataType.Enumerated AndAlso _
                    m_CategoryValues Is Nothing = False AndAlso _
                    m_CategoryValues.Length > 0 Then
                    Return True
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' ID takes no part in Equals.
        ''' </summary>
        Public Property ID As Integer Implements ITerminologyAttributeType.ID
            Get
                Return Me.m_ID
            End Get
            Set(ByVal value As Integer)
                m_ID = value
            End Set
        End Property

        ''' <summary>
        ''' All the category values that this type has.
        ''' Only valid if the type indicates that the Attribute type is enumerated
        ''' </summary>
        Public Property CategoryValues() As Category() Implements ITerminologyAttributeType.CategoryValues
            Get
                Return m_CategoryValues
            End Get
            Set(ByVal value As Category())
                m_CategoryValues = value
            End Set
        End Property

        ''' <summary>
        ''' One of the AttributeDataType values.
        ''' </summary>
        Public Property DataType() As AttributeDataType Implements ITerminologyAttributeType.DataType
            Get
                Return m_DataType
            End Get
            Set(ByVal value As AttributeDataType)
                m_DataType = value
            End Set
        End Property

        ''' <summary>
        ''' Full name for the terminology attribute.
        ''' </summary>
        Public Property Name() As String Implements ITerminologyAttributeType.Name
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        ''' <summary>
        ''' String used to identify  the terminology attribute 
        ''' </summary>
        Public Property Token() As String Implements ITerminologyAttributeType.Token
            Get
                Return m_Token
            End Get
            Set(ByVal value As String)
                m_Token = value
            End Set
        End Property

        ''' <summary>
        ''' Compares DataType, HasCategoryValues, Name and Token. ID and the category contents are
        ''' ignored. The type must match exactly, so a derived instance never compares equal.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As [Object]) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If obj.GetType IsNot GetType(TerminologyAttributeType) Then
                Return False
            End If
            Dim entry As TerminologyAttributeType = CType(obj, TerminologyAttributeType)
            If entry.DataType <> Me.DataType Then
                Return False
            End If
            If entry.HasCategoryValues <> Me.HasCategoryValues Then
                Return False
            End If
            If entry.Name <> Me.Name Then
                Return False
            End If
            If entry.Token <> Me.Token Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Token alone, with Nothing hashed as "", as Equals compares it.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return If(Me.Token, "").GetHashCode
        End Function

        Public Overrides Function ToString() As [String]
            ' For example, Token "abc" with Name "Abc" gives "abc (Abc)".
            Return Me.Token + " (" + Me.Name + ")"
        End Function
#End Region

#Region "Attributes"
        Protected m_DataType As AttributeDataType
        Protected m_Name As String
        Protected m_Token As String
        Protected m_CategoryValues As Category()

#End Region

    End Class
End Namespace
