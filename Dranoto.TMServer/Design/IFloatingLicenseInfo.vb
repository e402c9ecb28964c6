Imports System.Runtime.InteropServices

Namespace Design

    ''' <summary>
    ''' Request for a floating license, carrying only the machine code as a string.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("A86CC529-F8BF-450A-853C-3F723B89AF6F")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IFloatingLicenseInfo

        <DispId(1)> Property MachineCode() As String

    End Interface

End Namespace
