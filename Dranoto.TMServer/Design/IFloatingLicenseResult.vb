Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' Answer to a floating license request: whether one may be requested, the license code, and a
    ''' license service URL, all as plain values.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("0A855D6F-B9D2-4283-9CE5-9CBD224E4599")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IFloatingLicenseResult

        <DispId(1)> Property CanRequestFloatingLicense() As Boolean
        <DispId(2)> Property LicenseCode() As String
        <DispId(3)> Property LicenseServiceURL() As String

    End Interface

End Namespace
