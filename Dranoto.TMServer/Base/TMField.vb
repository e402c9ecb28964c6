Namespace Base
    ''' <summary>
    ''' The fields of a translation memory entry. TMFieldsCollection lists them by these names.
    ''' </summary>
    Public Enum TMField
        MainSentence
        Translation
        [Date]
        UserID
        Subject
        Client
        ProjectID
        FileID
        RowID
    End Enum
End Namespace
