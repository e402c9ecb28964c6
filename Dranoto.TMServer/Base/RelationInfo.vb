' A serializable, COM-visible container that links two lemmas by their integer ids, Lemma1Id and
' Lemma2Id, through the IRelationInfo interface. Both ids start at 0, and nothing here checks
' whether they differ or refer to existing lemmas. It serializes to XML under the root element
' "relationInfo" in the TMServer schema namespace.
#Region " Option Statements "
Option Strict On
Option Explicit On
#End Region

#Region " Imports Statements "
Imports System
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

#End Region

#Region " Dranoto.TMServer.Base namespace "
Namespace Base
#Region " RelationInfo class "
''' <summary>
''' IsNullable:=False on the root means a null instance is not written as an xsi:nil root element.
''' </summary>
<Serializable()>
<XmlRoot(ElementName:="relationInfo", Namespace:="http://www.dranoto.com/schema/TMServer", IsNullable:=False)>
<ComVisible(True), Guid("47CB41CB-AE46-4d72-967F-18D28896B72F")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("Dranoto_TMServer_Base.RelationInfo")>
Public Class RelationInfo
    Implements Dranoto.TMServer.Design.IRelationInfo

#Region "Protected m_Lemma1Id as Integer"
    Protected m_Lemma1Id As Integer
#End Region

#Region "Public Property Lemma1Id as Integer"
    Public Property Lemma1Id() As Integer Implements Dranoto.TMServer.Design.IRelationInfo.Lemma1Id
        Get
            Return m_Lemma1Id
        End Get
        Set(ByVal Value As Integer)
            m_Lemma1Id = Value
        End Set
    End Property
#End Region

#Region "Protected m_Lemma2Id as Integer"
    Protected m_Lemma2Id As Integer
#End Region

#Region "Public Property Lemma2Id as Integer"
    Public Property Lemma2Id() As Integer Implements Dranoto.TMServer.Design.IRelationInfo.Lemma2Id
        Get
            Return m_Lemma2Id
        End Get
        Set(ByVal Value As Integer)
            m_Lemma2Id = Value
        End Set
    End Property
#End Region


#Region "Public Sub New"
    Public Sub New()


    End Sub    'New
#End Region

End Class 'RelationInfo
#End Region
End Namespace
#End Region
