Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

#If (Not DESKTOP) AndAlso (Not CFWIN) Then

Namespace Base

    ''' <summary>
    ''' Represents the result of a scan of a string against the tm engine. It contains the ScanMatch array of the scan result.
    ''' </summary>
    ''' <remarks>Derived from EngineResult and implements the Dranoto.TMServer.Design.IScanResult interface.</remarks>
    <Serializable()> _
    <XmlRoot(ElementName:="ScanResult", Namespace:="http://www.dranoto.com/schema/TMServer")> _
    <ComVisible(True)> _
    <ProgId("Dranoto_TMServer_Base.ScanResult")> _
    <Guid("FC2C34B4-A2B4-4f5f-9EED-1E984D4D2131")> _
    <ClassInterface(ClassInterfaceType.None)> _
    Public Class ScanResult
        Inherits EngineResult
        Implements Design.IScanResult

        ''' <summary>
        ''' Starts empty. The setter can still store Nothing, in which case Count reports 0.
        ''' </summary>
        Protected m_Matches() As ScanMatch = New ScanMatch() {}

        ''' <summary>
        ''' Kept out of the XML form, so ProxyId does not survive XML serialization.
        ''' </summary>
        <XmlIgnore()> _
        Public Overrides Property ProxyId() As String Implements Design.IScanResult.ProxyId
            Get
                Return MyBase.ProxyId
            End Get
            Set(ByVal Value As String)
                MyBase.ProxyId = Value
            End Set
        End Property

        ''' <summary>
        ''' Creates a new empty instance of the ScanResult class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The count of elements in the matches array.
        ''' </summary>
        <XmlIgnore()> _
        Public ReadOnly Property Count() As Integer Implements Design.IScanResult.Count
            Get
                If (Not (m_Matches Is Nothing)) Then
                    Return (m_Matches.Length)
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Array of objects that represent the match of the strings scanned against the tm engine.
        ''' </summary>
        Public Property Matches() As ScanMatch() Implements Design.IScanResult.Matches
            Set(ByVal Value As ScanMatch())
                m_Matches = Value
            End Set
            Get
                Return m_Matches
            End Get
        End Property

        ''' <summary>
        ''' Returns a hash code for this object, to implement System.Object.GetHashCode()
        ''' </summary>
        ''' <returns>Integer</returns>
        Public Overrides Function GetHashCode() As Integer
            Dim hash As Integer = 0
            Dim i As Integer
            If (Not (m_Matches Is Nothing)) Then
                If (m_Matches.Length > 0) Then
                    For i = m_Matches.GetLowerBound(0) To m_Matches.GetUpperBound(0)
                        If (Not (m_Matches(i) Is Nothing)) Then
                            ' XOR of the match hashes ignores order, and two identical matches
                            ' cancel out. For example, the hashes of [m, m] and of an empty array
                            ' are both 0.
                            hash = hash Xor m_Matches(i).GetHashCode()
                        End If
                    Next i
                End If
            End If
            Return (hash)
        End Function

        ''' <summary>
        ''' Override to compare two objects to see that they hold the same matches
        ''' </summary>
        Public Overrides Function Equals(ByVal Obj As Object) As Boolean
            ' Equality rests on equal Count and the same matches, so the same matches in a
            ' different order compare equal. A result whose Matches is Nothing is never equal to
            ' anything, including another such result.
            If ((Not (Obj Is Nothing)) AndAlso (Obj.GetType Is GetType(ScanResult))) = True Then
                Dim objResult As ScanResult = CType(Obj, ScanResult)
                If (objResult.Count = Me.Count) AndAlso _
                  (Not (objResult.Matches Is Nothing)) AndAlso _
                  (Not (Me.Matches Is Nothing)) Then
                    Dim Rest As New System.Collections.ArrayList(objResult.Matches)
                    For Each Match As ScanMatch In Me.Matches
                        If Rest.IndexOf(Match) < 0 Then Return (False)
                        Rest.Remove(Match)
                    Next
                    Return (True)
                Else
                    Return (False)
                End If
            End If
            Return (False)
        End Function


    End Class

End Namespace
#End If
