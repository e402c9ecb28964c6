Imports System.Runtime.InteropServices
Imports Dranoto.TMServer.Base

Namespace Design

    ''' <summary>
    ''' Outcome of one memory operation: the translation ID, flags in MemoryOperationResults, an
    ''' error text, and IsSuccess as a method rather than a property.
    ''' </summary>
    <ComVisible(True)> _
    <Guid("F38BB357-C264-42FA-A07E-45AFC0870F94")> _
    <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IMemoryResult

        <DispId(1)> Property TranslationID() As Int32
        <DispId(2)> Function IsSuccess() As Boolean
        <DispId(3)> Property OperationResult() As MemoryOperationResults
        <DispId(4)> Property ErrorDescription() As String

    End Interface

End Namespace
