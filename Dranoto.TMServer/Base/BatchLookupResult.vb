' Carries the results of a batch lookup as a LookupResult array, plus the proxy id inherited from
' EngineResult. ProxyId is overridden only to bind the base property to the interface member; get
' and set go straight to the base field, which starts as an empty string.
Imports TM = Dranoto.TMServer.Design
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

Namespace Base
<Serializable(), _
ComVisible(True), _
Guid("D9EB41FB-9FBF-48c7-A464-059B2DEBA7CC"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("Dranoto_TMServer_Base.BatchLookupResult"), _
XmlRoot("BatchLookupResult", Namespace:="http://www.tmvendor.example/schema/TMServer")> _
Public Class BatchLookupResult
    Inherits EngineResult
    Implements TM.IBatchLookupResult


    Protected m_LookupResults() As LookupResult

    Public Overrides Property ProxyId As String Implements TM.IBatchLookupResult.ProxyId
        Get
            Return MyBase.ProxyId
        End Get
        Set(ByVal Value As String)
            MyBase.ProxyId = Value
        End Set
    End Property

    ''' <summary>
    ''' The array is stored and returned by reference, so element changes made by either holder are
    ''' seen by both.
    ''' </summary>
    Public Property LookupResults() As LookupResult() Implements TM.IBatchLookupResult.LookupResults
        Get
            Return m_LookupResults
        End Get
        Set(ByVal Value() As LookupResult)
            Me.m_LookupResults = Value
        End Set
    End Property

    Public Function Count() As Integer Implements TM.IBatchLookupResult.Count
        ' Returns 0 while no array has been set, so callers can ask for a count before results
        ' arrive.
        If Me.m_LookupResults IsNot Nothing AndAlso Me.m_LookupResults.Length >= 0 Then
            Return Me.m_LookupResults.Length
        End If
        Return 0
    End Function
End Class
End Namespace
