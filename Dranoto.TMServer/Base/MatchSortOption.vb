' Lists the choices for ordering matches and exposes them to COM. PreferNewer is zero, so it is
' the default.
Option Strict On

Imports System.Runtime.InteropServices

Namespace Base

<ComVisible(True)> _
Public Enum MatchSortOption
   PreferOlder = -1
   PreferNewer = 0
   PrjDBOrder = 1
End Enum

End Namespace
