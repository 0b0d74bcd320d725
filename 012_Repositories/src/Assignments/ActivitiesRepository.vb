' Reads activity records from a human-resources entity context, projects each row into an Activity
' model, and filters them by id, by deletion flag, or by business and department assignment. Each
' public method opens its own context from the injected factory and calls ToList before that
' context is disposed, so callers receive lists that no longer depend on it. The assignment-based
' lookup and the query-based lookup also fill each activity's Assignments through a shared helper.
' The id-based and all-activities lookups leave Assignments unset.
Namespace Assignments

    <RepositoryComponent>
    Public Class ActivitiesRepository
        Implements Models.Assignment.IActivitiesRepository, Models.Repositories.IGenericReadOnlyRepository(Of Models.Assignment.Activity, Guid)

        ''' <summary>
        ''' Invoked once per public call, and the context it returns is disposed when that call
        ''' ends.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        Public Function GetItem(id As Guid) As Models.Assignment.Activity Implements Models.Repositories.IGenericReadOnlyRepository(Of Models.Assignment.Activity, Guid).GetItem
            Using context = _contextFactory.Invoke()
                ' Deleted rows are not excluded here, and Nothing is returned when no row has the
                ' id.
                Return GetActivitites(context).FirstOrDefault(Function(x) x.ActivityUID = id)
            End Using
        End Function

        Public Function GetActivities(ids As IEnumerable(Of Guid), Optional deleted As Boolean = False, Optional IfContainsAllItemLoadAll As Boolean = False) As IEnumerable(Of Models.Assignment.Activity) Implements Models.Assignment.IActivitiesRepository.GetActivities
            Using context = _contextFactory.Invoke()
                ' With the flag set, Guid.Empty anywhere in ids means "everything". For example,
                ' ids {Empty, X} returns every non-deleted activity, not just X. GetAllActivities
                ' opens its own second context for this.
                If IfContainsAllItemLoadAll AndAlso ids.Contains(Guid.Empty) Then
                    Return GetAllActivities(deleted).Where(Function(s) s.ActivityUID <> Guid.Empty).ToList()
                End If

                ' When deleted is True, deleted and non-deleted rows are both returned, not only
                ' deleted ones.
                Return GetActivitites(context) _
                    .Where(Function(s) ids.Contains(s.ActivityUID) AndAlso (If(deleted, True, s.IsDeleted = False))) _
                    .ToList()
            End Using
        End Function

        Public Function GetActivities(businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid), Optional getDeleted As Boolean = False) As IList(Of Models.Assignment.Activity) Implements Models.Assignment.IActivitiesRepository.GetActivities
            ' Both id lists must be non-empty, otherwise an empty array is returned without
            ' touching the database.
            If businessIds Is Nothing OrElse businessIds.Count = 0 OrElse departmentIds Is Nothing OrElse departmentIds.Count = 0 Then
                Return New Models.Assignment.Activity() {}
            End If

            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                ' Opening the connection explicitly keeps it open across the following queries
                ' until the context is disposed.
                context.Database.Connection.Open()
                ' Guid.Empty in an assignment's business or department column acts as a wildcard.
                ' For example, a row (Empty, D1) matches businessIds {B1} with departmentIds {D1}.
                Dim activityIds = (From ass In context.FST_TätigkeitenZuordnungenSet
                                   Where (ass.BetriebUID = Guid.Empty OrElse businessIds.Contains(ass.BetriebUID)) AndAlso (ass.AbteilungUID = Guid.Empty OrElse departmentIds.Contains(ass.AbteilungUID))
                                   Select ass.TätigkeitUID).Distinct
                ' activityIds is still an unexecuted query, so it is composed into this one and
                ' runs inside the same database query.
                Dim activities = (From x In GetActivitites(context)
                                  Where activityIds.Contains(x.ActivityUID) AndAlso
                                    (If(getDeleted, True, Not x.IsDeleted))).ToList()
                SetAssignments(context, activities)
                Return activities
            End Using
        End Function

        Public Function GetItems(query As Models.Repositories.IQuery(Of Models.Assignment.Activity)) As IEnumerable(Of Models.Assignment.Activity) Implements Models.Repositories.IGenericReadOnlyRepository(Of Models.Assignment.Activity, Guid).GetItems
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                context.Database.Connection.Open()
                Dim activities = (From x In GetActivitites(context)
                                  Select x).ToList()
                SetAssignments(context, activities)
                ' The caller's filter is applied in memory after the whole table and its
                ' assignments are loaded, so it can test Assignments.
                Return activities.AsQueryable.Where(query.AsExpression).ToList()
            End Using
        End Function

        ''' <summary>
        ''' Fetches assignments for all given activities in one query, then splits them in memory.
        ''' An activity without any assignments receives an empty list.
        ''' </summary>
        Private Shared Sub SetAssignments(context As Lorvator.DataModels.HumanResources.Entities, activities As List(Of Models.Assignment.Activity))
            Dim activitieIds = From x In activities Select x.ActivityUID
            Dim assignments = (From x In context.FST_TätigkeitenZuordnungenSet
                              Where activitieIds.Contains(x.TätigkeitUID)
                              Select New Models.Organization.ActivityAssignment With {.ActivityUID = x.TätigkeitUID, .BusinessUID = x.BetriebUID, .DepartmentUID = x.AbteilungUID}).ToList
            For Each activity In activities
                activity.Assignments = (From x In assignments Where x.ActivityUID = activity.ActivityUID).ToList
            Next
        End Sub

        Public Function GetAllActivities(Optional deleted As Boolean = False) As IEnumerable(Of Models.Assignment.Activity) Implements Models.Assignment.IActivitiesRepository.GetAllActivities
            Using context = _contextFactory.Invoke()
                Return GetActivitites(context) _
                    .Where(Function(s) If(deleted, True, s.IsDeleted = False)) _
                    .ToList()
            End Using
        End Function

        Private Function GetActivitites(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of Models.Assignment.Activity)
            ' Returns an IQueryable so callers' filters are translated into the database query. It
            ' must be enumerated before the context is disposed.
            Return context.FST_TätigkeitenSet.Select(Function(x) New Models.Assignment.Activity With {.ActivityUID = x.TätigkeitUID, .Color = x.Farbe, .IsDeleted = x.Storno, .Name = x.Bezeichnung, .Shortname = x.Kürzel, .SortId = x.SortId})
        End Function
    End Class

End Namespace
