' Reads one employment's tasks and meetings that overlap a period and merges them into a single
' list ordered by start. Each call opens its own context from the factory and runs two separate
' queries. The first finds tasks the employment edits that have both planned bounds set. The
' second finds uncancelled meetings it takes part in. Both lists are materialized before they are
' joined and sorted in memory.
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Solrotro

Namespace Solrotro

    ''' <summary>
    ''' An employment's day: the tasks it edits that are planned in a period, and the meetings it
    ''' takes part in.
    ''' </summary>
    <RepositoryComponent>
    Public Class MyDayAppointmentRepository
        Implements IMyDayAppointmentRepository

        ''' <summary>
        ''' Each call to GetMyDayAppointments invokes the factory once, and its Using block disposes
        ''' that context.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Tasks planned (GeplantVon to GeplantBis) and meetings not cancelled that overlap the
        ''' period from StartDate to EndDate, ordered by their start.
        ''' </summary>
        Public Function GetMyDayAppointments(StartDate As Date, EndDate As Date, EmploymentUID As Guid) As IEnumerable(Of MyDayAppointment) Implements IMyDayAppointmentRepository.GetMyDayAppointments
            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()
                ' Opening the connection keeps it open across both queries until disposal instead
                ' of per query.
                context.Database.Connection.Open()
                ' Overlap test: a task 08:00–10:00 matches a period 09:00–17:00 because 08:00 <=
                ' 17:00 and 10:00 >= 09:00; a task lacking either planned bound never matches.
                Dim tasks = (From t In context.TasksSet
                             Where t.BearbeiterUID.HasValue AndAlso t.BearbeiterUID.Value = EmploymentUID AndAlso t.GeplantVon.HasValue AndAlso t.GeplantBis.HasValue AndAlso
                                   t.GeplantVon.Value <= EndDate AndAlso t.GeplantBis.Value >= StartDate
                             Select New MyDayAppointment With {
                                 .MyDayAppointmentUID = t.TaskUID, .AppointmentTyp = MyDayAppointment.MyDayAppointmentTyp.Task,
                                 .StartDate = t.GeplantVon.Value, .EndDate = t.GeplantBis.Value, .StateUID = t.StatusUID,
                                 .Priority = CType(t.Prio, TaskPrioritäten), .ContextUID = t.TaskUID, .Titel = t.Titel, .Info = t.Text}).ToList()
                ' Meetings set no Priority, so it keeps its default value.
                Dim meetings = (From m In context.TermineSet
                                Where Not m.Storno AndAlso m.Von <= EndDate AndAlso m.Bis >= StartDate AndAlso
                                      m.TerminTeilnehmer.Any(Function(p) p.BeschäftigungUID = EmploymentUID)
                                Select New MyDayAppointment With {
                                    .MyDayAppointmentUID = m.TerminUID, .AppointmentTyp = MyDayAppointment.MyDayAppointmentTyp.Meeting,
                                    .StartDate = m.Von, .EndDate = m.Bis, .StateUID = m.StatusUID, .ContextUID = m.TerminUID, .Titel = m.Titel, .Info = m.Text}).ToList()
                ' OrderBy is stable, so on equal starts tasks stay ahead of meetings.
                Return tasks.Concat(meetings).OrderBy(Function(a) a.StartDate).ToList()
            End Using
        End Function

    End Class

End Namespace
