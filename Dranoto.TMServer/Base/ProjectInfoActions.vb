' Plain action codes, not flags. Update (3) is its own state, not Add combined with Delete.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Namespace Base
<Guid("20E53ACD-E4FF-4C96-974B-A9D47466B8B5")> _
<ComVisible(True)> _
Public Enum ProjectInfoActions
   NoChanges = 0
   Add = 1
   Delete = 2
   Update = 3
End Enum

End Namespace
