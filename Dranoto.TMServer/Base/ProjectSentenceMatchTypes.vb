' Codes, exposed to COM, for how a project sentence was matched. NoMatch is zero, the default
' value.
Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices

Namespace Base
<Guid("CF190F65-698E-4A06-8C14-12A6FA80A30F")> _
<ComVisible(True)> _
Public Enum ProjectSentenceMatchTypes

    NoMatch = 0
    Exact = 1
    Fuzzy = 2
    Assembled = 3
    MachineTranslated = 4

End Enum

End Namespace
