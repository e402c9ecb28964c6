Namespace Base

    ''' <summary>
    ''' Links a TBX attribute name to a terminology attribute type. The parameterless constructor
    ''' leaves both Nothing.
    ''' </summary>
    Public Class TBXAttributeTypeMapEntry

#Region "Attributes"
        ''' <summary>
        ''' Stored exactly as given. Neither the property setter nor the constructor checks it for
        ''' Nothing or an empty string.
        ''' </summary>
        Protected m_TBXAttribute As String
        ''' <summary>
        ''' Holds a reference to the attribute type object, not a copy. Later changes made through
        ''' the caller's reference also show up through TermAttrType.
        ''' </summary>
        Protected m_TermAttrType As TerminologyAttributeType
#End Region

#Region "Properties"
        Public Property TBXAttribute() As String
            Get
                Return m_TBXAttribute
            End Get
            Set(ByVal value As String)
                m_TBXAttribute = value
            End Set
        End Property

        Public Property TermAttrType() As TerminologyAttributeType
            Get
                Return m_TermAttrType
            End Get
            Set(ByVal value As TerminologyAttributeType)
                m_TermAttrType = value
            End Set
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Assigns the fields directly rather than through the properties, and either argument may
        ''' be Nothing.
        ''' </summary>
        Public Sub New(ByVal TBXAttribute As String, ByVal TermAttrType As TerminologyAttributeType)
            m_TBXAttribute = TBXAttribute
            m_TermAttrType = TermAttrType
        End Sub
#End Region

    End Class
End Namespace
