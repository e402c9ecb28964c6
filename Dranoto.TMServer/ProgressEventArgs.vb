' Event data carrying a completion percentage as a Short, given at construction and writable
' later.
Imports Zendaren.Components

Public Class ProgressEventArgs
    Inherits EventArgs

    Protected m_PercentComplete As Int16
    Public Property PercentComplete() As Short
        Get
            Return m_PercentComplete
        End Get
        Set(ByVal Value As Short)
            m_PercentComplete = Value
        End Set
    End Property

    ''' <summary>
    ''' No range check is made, so any Short value is accepted.
    ''' </summary>
    Public Sub New(ByVal Percent As Int16)
        Me.PercentComplete = Percent
    End Sub

End Class
