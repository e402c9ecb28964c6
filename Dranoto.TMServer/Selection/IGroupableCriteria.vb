' Requires implementers to supply their own equality and hash-code members.
Namespace Selection
Public Interface IGroupableCriteria
    Shadows Function Equals(ByVal obj As Object) As Boolean
    Shadows Function GetHashCode() As Integer
End Interface
End Namespace
