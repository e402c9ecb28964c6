' Reply to a floating-license request. It says whether a floating license may be requested and
' gives the license code and the license service URL. All three values are plain storage with no
' validation or parsing, and the URL is kept as the string it was given.
Imports TM = Dranoto.TMServer.Design
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Namespace Base
<Serializable(), _
Guid("1450781E-8321-459F-AE65-A74DAC2BA1F5"), _
ComVisible(True), _
ClassInterface(ClassInterfaceType.None), _
ProgId("Dranoto_TMServer_Base.FloatingLicenseResult"), _
XmlRoot("FloatingLicenseResult", Namespace:="http://www.tmvendor.example/schema/TMServer", IsNullable:=False)> _
Public Class FloatingLicenseResult
    Implements TM.IFloatingLicenseResult

    ''' <summary>
    ''' False until set, so a reply that never sets it means no license may be requested.
    ''' </summary>
    Protected m_CanRequestFloatingLicense As Boolean
    Protected m_LicenseCode As String
    Protected m_LicenseServiceURL As String

    Public Property CanRequestFloatingLicense() As Boolean Implements Design.IFloatingLicenseResult.CanRequestFloatingLicense
        Get
            Return Me.m_CanRequestFloatingLicense
        End Get
        Set(ByVal Value As Boolean)
            Me.m_CanRequestFloatingLicense = Value
        End Set
    End Property

    ''' <summary>
    ''' LicenseCode and LicenseServiceURL are Nothing until assigned.
    ''' </summary>
    Public Property LicenseCode() As String Implements Design.IFloatingLicenseResult.LicenseCode
        Get
            Return Me.m_LicenseCode
        End Get
        Set(ByVal Value As String)
            Me.m_LicenseCode = Value
        End Set
    End Property

    Public Property LicenseServiceURL() As String Implements Design.IFloatingLicenseResult.LicenseServiceURL
        Get
            Return Me.m_LicenseServiceURL
        End Get
        Set(ByVal Value As String)
            Me.m_LicenseServiceURL = Value
        End Set
    End Property

    ''' <summary>
    ''' The public parameterless constructor is required for XmlSerializer and for COM creation by
    ''' ProgId.
    ''' </summary>
    Public Sub New()

    End Sub
End Class
End Namespace
