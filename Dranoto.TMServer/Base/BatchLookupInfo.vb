' Holds a batch of lookup requests in one interface-typed array and exposes it through two
' properties that share that field. LookupInfos serves callers through IBatchLookupInfo and is
' skipped by XmlSerializer. XmlSerializationLookupInfos presents the same elements as concrete
' LookupInfo objects, so the serializer can write and read them. Count and GetLookupInfo both read
' through LookupInfos.
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

Namespace Base
<ComVisible(True), _
Guid("B5449B40-BBCC-4eb1-BBBB-1E44C6A01161"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("Dranoto_TMServer_Base.BatchLookupInfo"), _
Serializable(), _
XmlRoot("BatchLookupInfo", Namespace:="http://www.tmvendor.example/schema/TMServer")> _
Public Class BatchLookupInfo
    Implements Design.IBatchLookupInfo

    Protected m_LookupInfos As Design.ILookupInfo()

    <XmlIgnore()> _
    Public Property LookupInfos() As Design.ILookupInfo() Implements Design.IBatchLookupInfo.LookupInfos
        Get
            Return Me.m_LookupInfos
        End Get
        Set(ByVal Value As Design.ILookupInfo())
            Me.m_LookupInfos = Value
        End Set
    End Property

    Public Property XmlSerializationLookupInfos() As LookupInfo()
        Get
            If Me.m_LookupInfos IsNot Nothing Then
                ' Builds a new LookupInfo array of the same length and casts each element into it;
                ' an element whose runtime type is not LookupInfo makes the cast throw
                ' InvalidCastException.
                Dim li(Me.m_LookupInfos.Length - 1) As LookupInfo
                For i As Integer = 0 To Me.m_LookupInfos.Length - 1
                    li(i) = Me.m_LookupInfos(i)
                Next i
                Return li
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As LookupInfo())
            ' The array is stored as it is, with no copy, because a LookupInfo() can be held in an
            ' ILookupInfo() field.
            Me.m_LookupInfos = Value
        End Set
    End Property

    Public Sub SetLookupInfos(<[In]()> ByRef theLookupInfos() As Design.ILookupInfo) Implements Design.IBatchLookupInfo.SetLookupInfos
        Me.LookupInfos = theLookupInfos
    End Sub

    Public Function Count() As Integer
        ' A Nothing array counts as 0 elements.
        If Me.LookupInfos IsNot Nothing AndAlso Me.LookupInfos.Length >= 0 Then
            Return Me.LookupInfos.Length
        End If
        Return 0
    End Function

    Public Function GetLookupInfo(ByVal Index As Integer) As LookupInfo
        Dim theLookupInfo As LookupInfo = Nothing
        ' An index outside the array's bounds returns Nothing rather than throwing; for example,
        ' with 3 elements, index 3 gives Nothing. LookupInfos must already be set, because bounds
        ' are read from it.
        If Index >= Me.LookupInfos.GetLowerBound(0) AndAlso Index <= Me.LookupInfos.GetUpperBound(0) Then
            ' The caller receives a new LookupInfo built from the stored element, not the element
            ' itself.
            theLookupInfo = New LookupInfo(Me.LookupInfos(Index))
        End If
        Return theLookupInfo
    End Function
End Class
End Namespace
