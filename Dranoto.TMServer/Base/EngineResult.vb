' Abstract base for engine results that holds a proxy id. The id starts as an empty string, is
' overridable so that subclasses can bind it to their own interfaces, and is excluded from XML
' serialization.
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

Namespace Base
<Serializable()> _
Public MustInherit Class EngineResult

    Protected m_ProxyId As String

    <XmlIgnore()> _
    Public Overridable Property ProxyId As String
        Get
            Return Me.m_ProxyId
        End Get
        Set(Value As String)
            Me.m_ProxyId = Value
        End Set
    End Property

    ''' <summary>
    ''' Protected, so only subclasses can construct a result.
    ''' </summary>
    Protected Sub New()
        Me.m_ProxyId = ""
    End Sub
End Class
End Namespace
