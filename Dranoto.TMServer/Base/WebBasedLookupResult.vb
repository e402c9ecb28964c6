' Extends EngineResult with three match lists from a web-based lookup: TB lookup matches, TM
' lookup matches and TM concordance matches. Each list is serialized as its own nullable element
' in the TMServer schema namespace, and Count totals their lengths for callers. ProxyId is
' re-declared here only to satisfy IWebBasedLookupResult while storage stays in the base class.
Option Strict On

Imports System
Imports Dranoto.TMServer.Design

Imports System.Xml.Serialization

Namespace Base

Public Class WebBasedLookupResult
	Inherits EngineResult
	Implements IWebBasedLookupResult

#Region "Member Variables"

   ''' <summary>
   ''' The lists start as empty arrays rather than Nothing, so a new result has Count 0 and
   ''' serializes empty lists. The setters still accept Nothing.
   ''' </summary>
   Protected m_TBLookupMatches() As LookupMatch = {}
   Protected m_TMLookupMatches() As ScanMatch = {}
   Protected m_TMConcordanceMatches() As ScanMatch = {}

#End Region

#Region "Properties"

   ''' <summary>
   ''' Ignored by XmlSerializer because it is derived from the three arrays. A Nothing array adds 0:
   ''' with 2 TB matches, 3 TM matches and a Nothing concordance array, Count is 5.
   ''' </summary>
   <XmlIgnore()> _
   Public ReadOnly Property Count() As Int32 Implements IWebBasedLookupResult.Count
      Get
         Dim total As Int32 = 0
         If Not (Me.TBLookupMatches) Is Nothing Then total += Me.TBLookupMatches.Length
         If Not (Me.TMLookupMatches) Is Nothing Then total += Me.TMLookupMatches.Length
         If Not (Me.TMConcordanceMatches) Is Nothing Then total += Me.TMConcordanceMatches.Length
         Return total
      End Get
   End Property

   <XmlElement(ElementName:="TBLookupMatches", IsNullable:=True, Namespace:="http://www.tmserver.example/schema/TMServer")> _
   Public Property TBLookupMatches() As LookupMatch() Implements IWebBasedLookupResult.TBLookupMatches
      Get
         Return m_TBLookupMatches
      End Get
      Set(ByVal Value As LookupMatch())
         m_TBLookupMatches = Value
      End Set
   End Property

   <XmlElement(ElementName:="TMLookupMatches", IsNullable:=True, Namespace:="http://www.tmserver.example/schema/TMServer")> _
   Public Property TMLookupMatches() As ScanMatch() Implements IWebBasedLookupResult.TMLookupMatches
      Get
         Return m_TMLookupMatches
      End Get
      Set(ByVal Value As ScanMatch())
         m_TMLookupMatches = Value
      End Set
   End Property

    <XmlElement(ElementName:="TMConcordanceMatches", IsNullable:=True, Namespace:="http://www.tmserver.example/schema/TMServer")> _
    Public Property TMConcordanceMatches() As ScanMatch() Implements IWebBasedLookupResult.TMConcordanceMatches
        Get
            Return m_TMConcordanceMatches
        End Get
        Set(ByVal Value As ScanMatch())
            m_TMConcordanceMatches = Value
        End Set
    End Property

    ''' <summary>
    ''' Overrides only to bind EngineResult's ProxyId to the interface member; reads and writes go
    ''' straight to the base.
    ''' </summary>
    Public Overrides Property ProxyId() As String Implements IWebBasedLookupResult.ProxyId
        Get
            Return MyBase.ProxyId
        End Get
        Set(ByVal Value As String)
            MyBase.ProxyId = Value
        End Set
    End Property

    ''' <summary>
    ''' Parameterless constructor that XmlSerializer needs to rebuild an instance.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

End Class

End Namespace
