Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

Namespace Base

    ''' <summary>
    ''' Result of AddTranslationPairs. Like the other results it derives from EngineResult, whose
    ''' ProxyId is kept out of the XML.
    ''' </summary>
    <Serializable()> _
    <XmlRoot(ElementName:="AddPairsResult", Namespace:="http://www.dranoto.com/schema/TMServer")> _
    <ComVisible(True)> _
    <ProgId("Dranoto_TMServer_Base.AddPairsResult")> _
    <Guid("3F6A9C25-8E1B-4D70-A2C4-5B9E0F7D3A16")> _
    <ClassInterface(ClassInterfaceType.None)> _
    Public Class AddPairsResult
        Inherits EngineResult

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace
