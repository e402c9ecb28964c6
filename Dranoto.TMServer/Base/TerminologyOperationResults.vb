Imports System.Runtime.InteropServices

Namespace Base
<Guid("5B0E3D1A-6C2F-4E8B-9A57-2F4C8D1E7B63")> _
<Flags()> _
<ComVisible(True)> _
Public Enum TerminologyOperationResults
   ''' <summary>
   ''' A Flags enum like MemoryOperationResults. TerminologyResult.IsSuccess is False when Failure
   ''' or InvalidAttributeToken is set.
   ''' </summary>
   NoChanges = 0
   Failure = 1
   InvalidAttributeToken = 2
End Enum

End Namespace
