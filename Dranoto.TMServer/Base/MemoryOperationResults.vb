' Bit flags, exposed to COM, that report what a memory operation did. Each member is a distinct
' power of two, so results combine with Or and are tested with And. NoChanges (0) means no bit is
' set.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Namespace Base
<Guid("A8A4B12C-78E0-45dd-A3BF-698384BCCB45")> _
<Flags()> _
<ComVisible(True)> _
Public Enum MemoryOperationResults
   NoChanges = 0
   SrcAdded = 1
   TgtAdded = 2
   SrcUpdated = 4
   TgtUpdated = 8
   TranslationAdded = 16
   TranslationUpdated = 32
   SrcAddPermissionDenied = 64
   TgtAddPermissionDenied = 128
   SrcUpdatePermissionDenied = 256
   TgtUpdatePermissionDenied = 512
   TranslationAddPermissionDenied = 1024
   TranslationUpdatePermissionDenied = 2048
   DuplicatePairAdded = 4096
   ''' <summary>
   ''' Failure is one more independent bit, so it can appear in the same result as success bits such
   ''' as SrcAdded.
   ''' </summary>
   Failure = 8192
   UpdatePermissionDenied = 16384
   DeletePermissionDenied = 32768
   Deleted = 65536
   Updated = 131072
End Enum

End Namespace
