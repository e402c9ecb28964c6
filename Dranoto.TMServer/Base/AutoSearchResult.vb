Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

Namespace Base

    ''' <summary>
    ''' Result of the AutoSearch operation. ProxyId, from EngineResult, is kept out of the XML.
    ''' </summary>
    <Serializable()> _
    <XmlRoot(ElementName:="AutoSearchResult", Namespace:="http://www.dranoto.com/schema/TMServer")> _
    <ComVisible(True)> _
    <ProgId("Dranoto_TMServer_Base.AutoSearchResult")> _
    <Guid("9B1E7F40-2C6D-4A83-B5E9-D03A8C61F274")> _
    <ClassInterface(ClassInterfaceType.None)> _
    Public Class AutoSearchResult
        Inherits EngineResult

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace
