' Carries the ScanResult array returned for a batch scan, along with the proxy id inherited from
' EngineResult. The ProxyId override only maps the base property onto the interface member and
' forwards both get and set to the base.
Imports TM = Dranoto.TMServer.Design
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Namespace Base
<Serializable(), _
ComVisible(True), _
Guid("84EAFA05-C151-4660-9891-811D4B2A0A0D"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("Dranoto_TMServer_Base.BatchScanResult"), _
XmlRoot("BatchScanResult", Namespace:="http://www.tmvendor.example/schema/TMServer")> _
Public Class BatchScanResult
    Inherits EngineResult
    Implements TM.IBatchScanResult

    Protected m_ScanResults() As ScanResult

    Public Overrides Property ProxyId As String Implements TM.IBatchScanResult.ProxyId
        Get
            Return MyBase.ProxyId
        End Get
        Set(ByVal Value As String)
            MyBase.ProxyId = Value
        End Set
    End Property

    Public Property ScanResults() As ScanResult() Implements Design.IBatchScanResult.ScanResults
        Get
            ' Hands out the stored array itself, so callers that change its elements change this
            ' result.
            Return m_ScanResults
        End Get
        Set(ByVal Value() As ScanResult)
            Me.m_ScanResults = Value
        End Set
    End Property

    Public Function Count() As Integer Implements Design.IBatchScanResult.Count
        ' Reports 0 until ScanResults is assigned.
        If Me.m_ScanResults IsNot Nothing AndAlso Me.m_ScanResults.Length >= 0 Then
            Return Me.m_ScanResults.Length
        End If
        Return 0
    End Function
End Class
End Namespace
