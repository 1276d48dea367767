''' <summary>
''' Event data for a task status change, carrying the previous and the new TaskStatus as plain
''' settable properties that whoever raises the event fills in.
''' </summary>
Public Class OnTaskStatusChangedEventArgs : Inherits EventArgs
    Private m_OldStatus As TaskStatus
    Private m_NewStatus As TaskStatus

    Property OldTaskStatus() As TaskStatus
        Get
            Return m_OldStatus
        End Get
        Set(ByVal value As TaskStatus)
            m_OldStatus = value
        End Set
    End Property

    Property NewTaskStatus() As TaskStatus
        Get
            Return m_NewStatus
        End Get
        Set(ByVal value As TaskStatus)
            m_NewStatus = value
        End Set
    End Property
End Class
