' Pairs a lemma ID with a replacement lemma text as a COM-visible, XML-serializable object under
' the lemmaInfo root element. LemmaID starts at 0 and NewLemma at an empty string. IsNullable on
' NewLemma writes a Nothing value as an explicit nil element instead of leaving the element out.
Imports System.Xml.Serialization
Imports Dranoto.TMServer.Design

Namespace Base
<System.Serializable()> _
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.Guid("638AC691-3D7C-4d65-B224-2C55CD653DE3")> _
<System.Runtime.InteropServices.ProgId("Dranoto_TMServer_Base.LemmaInfo")> _
<XmlRootAttribute(ElementName:="lemmaInfo", IsNullable:=False, Namespace:="http://www.dranoto.com/schema/TMServer")> _
Public Class LemmaInfo
    Implements ILemmaInfo

#Region "Fields"
    Protected m_LemmaID As Int32
    Protected m_NewLemma As String = ""
#End Region

#Region "Properties"
    Public Property LemmaID() As Int32 Implements ILemmaInfo.LemmaID
        Get
            Return Me.m_LemmaID
        End Get
        Set(ByVal Value As Int32)
            Me.m_LemmaID = Value
        End Set
    End Property
	<XmlElement(IsNullable:=True)> _
	Public Property NewLemma() As String Implements ILemmaInfo.NewLemma
		Get
			Return Me.m_NewLemma
		End Get
		Set(ByVal Value As String)
			Me.m_NewLemma = Value
		End Set
	End Property
#End Region

End Class
End Namespace
