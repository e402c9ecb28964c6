' Maps language IDs to LanguageLevel objects on top of DictionaryBase. Reading a missing ID never
' throws and instead yields a level of NoPermissionDefined.
Namespace Base
Public Class LanguageLevelDictionary
    Inherits System.Collections.DictionaryBase
  
    Public Sub Add(ByVal LangID As Int32, ByVal Level As LanguageLevel)
        ' Adding an ID that is already present throws ArgumentException from the underlying
        ' Hashtable.
        Me.Dictionary.Add(LangID, Level)
    End Sub

    Default Public ReadOnly Property Item(ByVal LangID As Int32) As LanguageLevel
        Get
            If Me.Exists(LangID) Then
                Return DirectCast(Me.Dictionary.Item(LangID), LanguageLevel)
            Else
                Dim Return_Level As LanguageLevel
                ' The fallback is a new object that is never stored, so changing it does not
                ' affect later lookups.
                Return_Level = New LanguageLevel()
                Return_Level.Level = LanguageLevel.NoPermissionDefined
                Return Return_Level
            End If
        End Get
    End Property

    Public ReadOnly Property Exists(ByVal LangID As Int32) As Boolean
        Get
            Return Dictionary.Contains(LangID)
        End Get
    End Property

    Private Sub CopyTo(ByVal array() As LanguageLevel, ByVal index As Integer)
        Me.Dictionary.CopyTo(array, index)
    End Sub

End Class
End Namespace
