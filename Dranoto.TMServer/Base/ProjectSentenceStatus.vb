' Codes, exposed to COM, for a project sentence's progress. Unmarked is zero, the default.
Option Strict On

Imports System.Runtime.InteropServices

Namespace Base

<Guid("2FA7BD29-651D-4261-9661-35CCDF0C3D4F")> _
<ComVisible(True)> _
    Public Enum ProjectSentenceStatus
        Unmarked = 0
        Pending = 1
        Finished = 2
    End Enum

End Namespace
