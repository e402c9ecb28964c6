' Exposes one shared, fixed list of the TM fields, each named by its enum member's identifier. The
' list is built once, when the type is first used, and instances hold no state of their own.
Namespace Base
    Public Class TMFieldsCollection

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

#Region "Attributes"
        ''' <summary>
        ''' ToString on an enum member gives its identifier, so TMField.Date, for example, is listed
        ''' with FieldName "Date". The order written here is the order callers see.
        ''' </summary>
        Private Shared m_TMFields() As TMFields =
                                                {
                                                New TMFields(TMField.MainSentence.ToString(), TMField.MainSentence),
                                                New TMFields(TMField.Translation.ToString(), TMField.Translation),
                                                New TMFields(TMField.Date.ToString(), TMField.Date),
                                                New TMFields(TMField.UserID.ToString(), TMField.UserID),
                                                New TMFields(TMField.Subject.ToString(), TMField.Subject),
                                                New TMFields(TMField.Client.ToString(), TMField.Client),
                                                New TMFields(TMField.ProjectID.ToString(), TMField.ProjectID),
                                                New TMFields(TMField.FileID.ToString(), TMField.FileID),
                                                New TMFields(TMField.RowID.ToString(), TMField.RowID)
                                                }
#End Region

#Region "Methods"
        ''' <summary>
        ''' Returns the shared array itself, not a copy. A caller that replaces an element or sets a
        ''' FieldName changes it for every later caller.
        ''' </summary>
        Public Shared Function GetFields() As TMFields()
            Return m_TMFields
        End Function

#End Region

    End Class
End Namespace
