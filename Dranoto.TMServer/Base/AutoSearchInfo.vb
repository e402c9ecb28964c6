Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

Namespace Base

    ''' <summary>
    ''' Request of the AutoSearch operation.
    ''' </summary>
    <Serializable()> _
    <XmlRoot(ElementName:="AutoSearchInfo", Namespace:="http://www.dranoto.com/schema/TMServer", IsNullable:=False)> _
    <ComVisible(True)> _
    <ProgId("Dranoto_TMServer_Base.AutoSearchInfo")> _
    <Guid("C2D84E17-5A3F-4B96-8E0D-71F6A9B3C528")> _
    <ClassInterface(ClassInterfaceType.None)> _
    Public Class AutoSearchInfo

        ''' <summary>
        ''' The public parameterless constructor lets XmlSerializer create the object when reading
        ''' AutoSearchInfo XML; it sets nothing, and the class declares no members for request data.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

End Namespace
