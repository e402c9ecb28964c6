' Holds a batch of scan requests in one IScanInfo array. ScanInfos serves callers through the
' interface and is ignored by XmlSerializer. XmlSerializationScanInfos exposes the same field as
' concrete ScanInfo elements for XML writing and reading. Count and GetScanInfo read the array
' through ScanInfos.
Imports TM = Dranoto.TMServer.Design
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Namespace Base
<Serializable(), _
ComVisible(True), _
Guid("FDB14687-A251-40e8-B5B9-D6588F6F2AC6"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("Dranoto_TMServer_Base.BatchScanInfo"), _
XmlRoot("BatchScanInfo", Namespace:="http://www.tmvendor.example/schema/TMServer")> _
Public Class BatchScanInfo
    Implements TM.IBatchScanInfo

    Protected m_ScanInfos As TM.IScanInfo()

    <XmlIgnore()> _
    Public Property ScanInfos() As TM.IScanInfo() Implements Design.IBatchScanInfo.ScanInfos
        Get
            Return Me.m_ScanInfos
        End Get
        Set(ByVal Value As TM.IScanInfo())
            Me.m_ScanInfos = Value
        End Set
    End Property

    Public Property XmlSerializationScanInfos() As ScanInfo()
        Get
            If Me.m_ScanInfos IsNot Nothing Then
                ' Each element is cast to ScanInfo while being copied into a fresh array of equal
                ' length; any other IScanInfo implementation throws InvalidCastException here.
                Dim sis(Me.m_ScanInfos.Length - 1) As ScanInfo
                For i As Integer = 0 To Me.m_ScanInfos.Length - 1
                    sis(i) = Me.m_ScanInfos(i)
                Next i
                Return sis
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As ScanInfo())
            ' A deserialized ScanInfo() is kept directly in the interface-typed field, without
            ' copying.
            Me.m_ScanInfos = Value
        End Set
    End Property

    Public Sub SetScanInfos(<[In]()> ByRef theScanInfos() As Design.IScanInfo) Implements Design.IBatchScanInfo.SetScanInfos
        Me.ScanInfos = theScanInfos
    End Sub

    Public Function Count() As Integer
        ' Counts 0 when no array is set.
        If Me.ScanInfos IsNot Nothing AndAlso Me.ScanInfos.Length >= 0 Then
            Return Me.ScanInfos.Length
        End If
        Return 0
    End Function

    Public Function GetScanInfo(ByVal Index As Integer) As ScanInfo
        Dim theScanInfo As ScanInfo = Nothing
        ' Out-of-range indexes yield Nothing, for example -1 or Length. ScanInfos must not be
        ' Nothing, because its bounds are queried.
        If Index >= Me.ScanInfos.GetLowerBound(0) AndAlso Index <= Me.ScanInfos.GetUpperBound(0) Then
            ' Returns a newly constructed ScanInfo made from the stored element rather than the
            ' stored object.
            theScanInfo = New ScanInfo(Me.ScanInfos(Index))
        End If
        Return theScanInfo
    End Function
End Class
End Namespace
