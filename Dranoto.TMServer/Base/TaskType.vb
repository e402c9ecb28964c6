Namespace Base
    ''' <summary>
    ''' The kind of work a ProjectPackageTask stands for.
    ''' </summary>
    Public Enum TaskType
        Translation = 0
    End Enum
End Namespace
