' Enumerates attribute value types and exposes them to COM. Undefined uses Int32.MinValue, which
' lies far outside the small positive codes.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Namespace Base

<Guid("4DBD7793-A339-4b5f-B892-3241044F9BAC")> _
<ComVisible(True)> _
Public Enum AttributeDataType
   None = 0
   [Integer] = 3
   [String] = 4
   [Boolean] = 5
   [Date] = 6
   [Enumerated] = 7
   Undefined = Int32.MinValue
End Enum

End Namespace
