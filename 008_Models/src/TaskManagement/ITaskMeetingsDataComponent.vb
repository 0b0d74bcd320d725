Namespace TaskManagement

    ''' <summary>
    ''' Basis-Interface für den Zugriff auf zugeordnete Termine eines Tasks
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskMeetingsDataComponent

        ''' <summary>
        ''' Same repository type as ITaskUnitOfWork.MeetingLinks and IFlatTaskUnitOfWork.Meetings.
        ''' </summary>
        ReadOnly Property TaskMeetings As ITaskMeetingsRepository

    End Interface

End Namespace
