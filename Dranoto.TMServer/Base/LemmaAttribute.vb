' Holds one attribute of a lemma: an ID, a category, a type ID, a token string and an untyped
' Value, plus references to the owning Lemma and to its TerminologyAttributeType.
' LemmaAttributeDictionary keys its entries by the token. Typed getters read Value back for COM
' callers, and they differ in how they treat a value of the wrong type. XML serialization writes
' the IDs, token, value and data type, but Lemma, AttributeTypeID and AttributeType are ignored,
' so they come back unset after XML deserialization.
Imports System.Xml.Serialization
Imports Dranoto.TMServer.Design
Namespace Base
<System.Serializable()> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("Dranoto_TMServer_Base.LemmaAttribute")> _
<System.Runtime.InteropServices.Guid("A9B6DCE6-21B3-4354-A8E2-578A683C352F")> _
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Xml.Serialization.XmlRootAttribute(ElementName:="lemmaAttribute", IsNullable:=False, Namespace:="http://www.dranoto.com/schema/TMServer")> _
Public Class LemmaAttribute
    Implements ILemmaAttribute

#Region "Fields"
    Protected m_AttributeID As Int32
    Protected m_CategoryID As Int32
    Protected m_Lemma As Lemma
    Protected m_AttributeToken As String = ""
    ''' <summary>
    ''' Untyped, so it can hold any value; the GetValueAs functions decide how to interpret it.
    ''' </summary>
    Protected m_Value As Object
    Protected m_AttributeTypeID As Int32
    Protected m_DataType As AttributeDataType
    Private m_AttributeType As TerminologyAttributeType
#End Region

#Region "Properties"
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Property AttributeID() As Int32
        Get
            Return Me.m_AttributeID
        End Get
        Set(ByVal Value As Int32)
            Me.m_AttributeID = Value
        End Set
    End Property
    Public Property CategoryID() As Int32 Implements ILemmaAttribute.CategoryID
        Get
            Return Me.m_CategoryID
        End Get
        Set(ByVal Value As Int32)
            Me.m_CategoryID = Value
        End Set
    End Property
    Public Function GetValueAsBoolean() As Boolean Implements ILemmaAttribute.GetValueAsBoolean
        Dim Result As Boolean
        If Me.Value IsNot Nothing Then
            ' DirectCast unboxes, so it throws InvalidCastException unless Value is a boxed
            ' Boolean; a string such as "True" fails. Nothing gives False.
            Result = DirectCast(Me.Value, Boolean)
        End If
        Return Result
    End Function
    Public Function GetValueAsDateTime() As DateTime Implements ILemmaAttribute.GetValueAsDateTime
        Dim Result As DateTime
        If Me.Value IsNot Nothing Then
            ' CDate converts rather than unboxes, so it also accepts a date string parsed with the
            ' current culture. Nothing yields DateTime's default value.
            Result = CDate(Me.Value)
        End If
        Return Result
    End Function
    Public Function GetValueAsInteger() As Integer Implements ILemmaAttribute.GetValueAsInteger
        Dim Result As Integer
        ' Only an exact Int32 is returned. A Long, a Short or a numeric string silently gives 0.
        If Me.Value IsNot Nothing AndAlso Me.Value.GetType Is GetType(Integer) Then
            Result = DirectCast(Me.Value, Integer)
        End If
        Return Result
    End Function
    Public Function GetValueAsString() As String Implements ILemmaAttribute.GetValueAsString
        Dim Result As String = ""
        ' Values that are not strings give "" rather than their ToString text; for example Value =
        ' 5 returns "".
        If Me.Value IsNot Nothing AndAlso Me.Value.GetType Is GetType(String) Then
            Result = DirectCast(Me.Value, String)
        End If
        Return Result
    End Function
    <System.Runtime.InteropServices.ComVisible(False), _
     XmlIgnoreAttribute()> _
    Public Property Lemma() As Lemma
        Get
            Return Me.m_Lemma
        End Get
        Set(ByVal Value As Lemma)
            Me.m_Lemma = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared as Object, so XmlSerializer writes the runtime type with xsi:type and writes
    ''' Nothing as a nil element. When an element has no type it recognizes, reading back yields an
    ''' XmlNode array, which LemmaAttributeDictionary.ReadXml converts.
    ''' </summary>
    <XmlElement(IsNullable:=True, Type:=GetType(Object))> _
    Public Property Value() As Object Implements ILemmaAttribute.Value
        Get
            Return Me.m_Value
        End Get
        Set(ByVal Value As Object)
            Me.m_Value = Value
        End Set
    End Property
    Public Sub SetValue(<System.Runtime.InteropServices.In()> ByRef NewValue As Object) Implements ILemmaAttribute.SetValue
        ' The In attribute makes COM marshal the ByRef argument in one direction only, so the
        ' caller's variable is never written back.
        Me.Value = NewValue
    End Sub
    <XmlIgnoreAttribute()> _
   <System.Runtime.InteropServices.ComVisible(False)> _
   Public Property AttributeTypeID() As Int32
        Get
            Return Me.m_AttributeTypeID
        End Get
        Set(ByVal Value As Int32)
            Me.m_AttributeTypeID = Value
        End Set
    End Property
    Public Property AttributeToken() As String Implements ILemmaAttribute.AttributeToken
        Get
            Return Me.m_AttributeToken
        End Get
        Set(ByVal Value As String)
            Me.m_AttributeToken = Value
        End Set
    End Property
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Property DataType() As AttributeDataType
        Get
            Return Me.m_DataType
        End Get
        Set(ByVal Value As AttributeDataType)
            Me.m_DataType = Value
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal token As String, ByVal Value As Object)
        MyClass.New()
        Me.AttributeToken = token
        Me.Value = Value
    End Sub
    Public Sub New(ByVal token As String, ByVal TypeId As Int32, ByVal Value As Object)
        ' Chains through the two-argument constructor so the token and value are set first, then
        ' adds the type ID.
        MyClass.New(token, Value)
        Me.AttributeTypeID = TypeId
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' AttributeType is not part of Equals or GetHashCode.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False), _
    XmlIgnoreAttribute()> _
    Public Property AttributeType() As TerminologyAttributeType
        Get
            Return Me.m_AttributeType
        End Get
        Set(ByVal Value As TerminologyAttributeType)
            Me.m_AttributeType = Value
        End Set
    End Property
#End Region

#Region "Overrides"
    ''' <summary>
    ''' Equality compares the fields that GetHashCode uses, so it also depends on Value's Equals and
    ''' the owning Lemma's.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim Attribute As LemmaAttribute
        Dim Result As Boolean

        If Not obj Is Nothing AndAlso obj.GetType() Is GetType(LemmaAttribute) Then
            Attribute = DirectCast(obj, LemmaAttribute)
            If Attribute.AttributeID = Me.AttributeID AndAlso Attribute.AttributeTypeID = Me.AttributeTypeID AndAlso _
               Attribute.CategoryID = Me.CategoryID AndAlso String.Equals(Attribute.AttributeToken, Me.AttributeToken) AndAlso _
               Object.Equals(Attribute.Lemma, Me.Lemma) AndAlso Object.Equals(Attribute.Value, Me.Value) Then
                Result = True
            End If
        End If

        Return Result
    End Function
    Public Overrides Function GetHashCode() As Integer
        ' Int32 hashes are the values themselves, so this is a plain XOR; for example AttributeID
        ' 5, AttributeTypeID 5 and CategoryID 0 give 5 Xor 5 Xor 0 = 0.
        Dim HashCode As Integer = Me.AttributeID.GetHashCode _
                                  Xor Me.AttributeTypeID.GetHashCode _
                                  Xor Me.CategoryID.GetHashCode

        If Not Me.AttributeToken Is Nothing Then
            HashCode = HashCode Xor Me.AttributeToken.GetHashCode()
        End If
        If Not Me.Lemma Is Nothing Then
            HashCode = HashCode Xor Me.Lemma.GetHashCode()
        End If
        If Not Me.Value Is Nothing Then
            HashCode = HashCode Xor Me.Value.GetHashCode()
        End If
        Return HashCode
    End Function
    Public Overrides Function ToString() As String
        ' Formats as token, " = ", then the value text; for example token "gender" and value "f"
        ' give "gender = f". A Nothing value leaves the right side empty.
        Dim Result As String = Me.AttributeToken & " = " & If(Me.Value Is Nothing, "", Me.Value.ToString())

        Return Result
    End Function
#End Region

End Class
End Namespace
