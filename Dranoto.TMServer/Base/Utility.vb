' Shared helper functions in a class that cannot be instantiated or inherited.
Option Explicit On
Option Strict On

Imports System
Imports System.IO

Namespace Base

Public NotInheritable Class Utility

   ' Utility object.  No instances.
   Private Sub New()
   End Sub

   ''' <summary>
   ''' Math.Min returns NaN when either argument is NaN, so MinOf3(1, NaN, 3) is NaN.
   ''' </summary>
   Public Shared Function MinOf3(ByVal N1 As Double, ByVal N2 As Double, ByVal N3 As Double) As Double
      Return Math.Min(Math.Min(N1, N2), N3)
   End Function

   Public Shared Function GetFileBytes(ByVal path As String) As Byte()
      Dim stream As FileStream = Nothing
      Dim reader As BinaryReader = Nothing
      Dim results() As Byte = Nothing
      Try
         stream = New FileStream(path, FileMode.Open, FileAccess.Read)
         reader = New BinaryReader(stream)
         ' Reads the whole file in one call. The CType to Int32 throws OverflowException for a
         ' file longer than Int32.MaxValue bytes. Open errors such as a missing file propagate
         ' after the Finally block closes whatever was opened.
         results = reader.ReadBytes(CType(stream.Length, Int32))
      Finally
         If Not reader Is Nothing Then
            reader.Close()
         End If
         If Not stream Is Nothing Then
            stream.Close()
         End If
      End Try
      Return results
   End Function

End Class
End Namespace
