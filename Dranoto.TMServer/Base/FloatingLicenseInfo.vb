' Request data for a floating license that carries only a machine code string. The public
' parameterless constructor lets XmlSerializer and COM clients create it.
Imports TM = Dranoto.TMServer.Design
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Namespace Base
<Serializable(), _
XmlRoot("FloatingLicenseInfo", Namespace:="http://www.tmvendor.example/schema/TMServer", IsNullable:=False), _
Guid("C6F6A27A-2417-49D5-AA22-53B02C2B7353"), _
ComVisible(True), _
ClassInterface(ClassInterfaceType.None), _
ProgId("Dranoto_TMServer_Base.FloatingLicenseInfo")> _
Public Class FloatingLicenseInfo
    Implements TM.IFloatingLicenseInfo

    ''' <summary>
    ''' Nothing until set; the string is stored without checks.
    ''' </summary>
    Protected m_MachineCode As String

    Public Property MachineCode() As String Implements Design.IFloatingLicenseInfo.MachineCode
        Get
            Return Me.m_MachineCode
        End Get
        Set(ByVal Value As String)
            Me.m_MachineCode = Value
        End Set
    End Property

    Public Sub New()

    End Sub
End Class
End Namespace
