Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.Rooms
Imports HumanResourcesEnums.Rooms

Namespace Rooms

    ''' <summary>
    ''' Handles data of the reservations' seating plans
    ''' </summary>
    <RepositoryComponent>
    Public Class ReservationSeatingPlansRepository
        Implements IReservationSeatingPlansRepository, IDataComponent

        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Tracked data of changed plans
        ''' </summary>
        Private _changedPlans As New HashSet(Of ReservationSeatingPlan)

        ''' <summary>
        ''' Collects the ids of plans that have to be deleted
        ''' </summary>
        Private _deletedPlans As New HashSet(Of Guid)

        ''' <summary>
        ''' New plans
        ''' </summary>
        Private _newPlans As New HashSet(Of ReservationSeatingPlan)

        ''' <summary>
        ''' Creates a new instance of the reservation seating plans repository
        ''' </summary>
        ''' <param name="contextFactory">A delegate which is used to create new contexts</param>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Adds a new plan
        ''' </summary>
        ''' <param name="plan">The new plan</param>
        Public Sub Add(plan As ReservationSeatingPlan) Implements IReservationSeatingPlansRepository.Add
            ' A null plan is ignored instead of raising an error.
            If plan Is Nothing Then Return
            _newPlans.Add(plan)
        End Sub

        ''' <summary>
        ''' Marks a seating plan for deletion
        ''' </summary>
        ''' <param name="plan">The plan that should be deleted</param>
        Public Sub Delete(plan As ReservationSeatingPlan) Implements IReservationSeatingPlansRepository.Delete
            If plan Is Nothing Then Return
            ' Deleted plans are tracked by id, so deleting the same plan twice, or another
            ' instance with the same id, has no further effect.
            If _deletedPlans.Contains(plan.Id) Then Return

            'if the new plan is marked for deletion, remove it from the new plans
            If _newPlans.Contains(plan) Then _newPlans.Remove(plan) Else _deletedPlans.Add(plan.Id)
            'deleted plans must not be marked as changed
            _changedPlans.Remove(plan)
        End Sub

        ''' <summary>
        ''' Marks a reservation seating plan as changed
        ''' </summary>
        ''' <param name="plan">The reservation seating plan</param>
        Public Sub MarkAsChanged(plan As ReservationSeatingPlan) Implements IReservationSeatingPlansRepository.MarkAsChanged
            If plan Is Nothing Then Return

            'new plans will be included in the save action, so they shouldn't be marked as changed
            If _newPlans.Contains(plan) Then Return

            'deleted plans must not be marked as changed
            If _deletedPlans.Contains(plan.Id) Then Return

            ' A plan that is marked several times is stored only once.
            _changedPlans.Add(plan)
        End Sub

        ''' <summary>
        ''' Returns the reservation's seating plans
        ''' </summary>
        ''' <param name="reservationId">The id of the reservation whose seating plans should be returned</param>
        Public Function GetReservationPlans(reservationId As Guid) As IList(Of ReservationSeatingPlan) Implements IReservationSeatingPlansRepository.GetReservationPlans
            ' Changed and deleted plans are left out of the database query, so a changed plan
            ' appears once with its unsaved in-memory values and a deleted plan does not appear at
            ' all.
            Dim deletedChangedPlansIds = _changedPlans.Select(Function(x) x.Id).Union(_deletedPlans)
            Dim plans = GetPlans(Function(x) x.ReservierungUID = reservationId _
                            AndAlso Not deletedChangedPlansIds.Contains(x.ZuweisungUID))
            Dim filter = Function(x As ReservationSeatingPlan) x.ReservationId = reservationId

            ' Changed and new plans come from memory, so the result includes edits that have not
            ' been saved yet.
            plans.AddRange(_changedPlans.Where(filter))
            plans.AddRange(_newPlans.Where(filter))
            Return plans
        End Function

        ''' <summary>
        ''' Returns the reservations' seating plans
        ''' </summary>
        ''' <param name="reservationIds">A collection of ids of reservations whose seating plans should be returned</param>
        Public Function GetReservationPlans(reservationIds As IEnumerable(Of Guid)) As IList(Of ReservationSeatingPlan) Implements IReservationSeatingPlansRepository.GetReservationPlans
            ' A null or empty id collection returns an empty result without opening a context.
            If reservationIds Is Nothing OrElse reservationIds.Count = 0 Then Return New ReservationSeatingPlan() {}

            ' Same exclusion as the single-reservation overload: the in-memory copies of changed
            ' plans replace their database rows.
            Dim deletedChangedPlansIds = _changedPlans.Select(Function(x) x.Id).Union(_deletedPlans)
            Dim plans = GetPlans(Function(x) reservationIds.Contains(x.ReservierungUID) _
                            AndAlso Not deletedChangedPlansIds.Contains(x.ZuweisungUID))
            Dim filter = Function(x As ReservationSeatingPlan) reservationIds.Contains(x.ReservationId)

            plans.AddRange(_changedPlans.Where(filter))
            plans.AddRange(_newPlans.Where(filter))
            Return plans
        End Function

        ''' <summary>
        ''' Returns data about reservation seating plans
        ''' </summary>
        ''' <param name="query">A LINQ expression that represents the filter of the returned reservation seating plans</param>
        Private Function GetPlans(
         query As Linq.Expressions.Expression(Of Func(Of RaumreservierungsTischpläne, Boolean))) _
         As List(Of ReservationSeatingPlan)
            Using context = _contextFactory()
                ' The context is disposed when the query returns, so the returned plans are not
                ' attached to any context.
                context.SetAsReadOnly()
                Return GetPlans(context, query)
            End Using
        End Function

        ''' <summary>
        ''' Returns data about reservation seating plans
        ''' </summary>
        ''' <param name="context">The context that should be used to query seating plans</param>
        ''' <param name="query">A LINQ expression that represents the filter of the returned reservation seating plans</param>
        Private Function GetPlans(
         context As Entities,
         query As Linq.Expressions.Expression(Of Func(Of RaumreservierungsTischpläne, Boolean))) _
         As List(Of ReservationSeatingPlan)
            ' This is an inner join, so an assignment whose seating plan id has no row in the
            ' seating plans set is not returned.
            Return (From assignment In context.RaumreservierungsTischpläneSet.Where(query)
                    Join seating In context.TischpläneSet
                    On assignment.TischplanUID Equals seating.TischplanUID
                    Select New ReservationSeatingPlan With {.Id = assignment.ZuweisungUID,
                                                            .Name = assignment.Bezeichnung,
                                                            .Note = assignment.Notiz,
                                                            .ReservationId = assignment.ReservierungUID,
                                                            .SeatingPlanId = assignment.TischplanUID,
                                                            .SeatingPlanDiagramData = seating.Tischdiagramm,
                                                            .SeatingPlanName = seating.Bezeichnung,
                                                            .SeatingPlanType = CType(seating.Typ, SeatingPlanTypes),
                                                            .ValidFrom = assignment.GültigVon,
                                                            .ValidUntil = assignment.GültigBis}).ToList()
        End Function

        ''' <summary>
        ''' Discards changes of tracked data
        ''' </summary>
        Public Sub ClearChanges() Implements IReservationSeatingPlansRepository.ClearChanges, IRepository.ClearChanges
            _changedPlans.Clear()
            _deletedPlans.Clear()
            _newPlans.Clear()
        End Sub

        ''' <summary>
        ''' Saves all changes
        ''' </summary>
        Public Sub SaveChanges() Implements IRepository.SaveChanges
            'updates have to be made from outside
        End Sub

        ''' <summary>
        ''' Saves all changes
        ''' </summary>
        ''' <param name="context">The context that should be used to save the changes</param>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            ' The repository writes through the entities context shared by the data component
            ' context, so its changes are saved together with the other components'.
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Saves all changes
        ''' </summary>
        ''' <param name="context">The context that should be used to save the changes</param>
        Public Sub SaveChanges(context As Entities)
            ' These steps only stage changes on the given context; it is written to the database
            ' when the caller saves that context. The tracked sets are kept until ClearChanges is
            ' called.
            If _changedPlans.Count > 0 Then SaveChangedPlans(context)
            If _deletedPlans.Count > 0 Then SaveDeletedPlans(context)
            If _newPlans.Count > 0 Then SaveNewPlans(context)
        End Sub

        ''' <summary>
        ''' Saves changes of plans
        ''' </summary>
        ''' <param name="context">The context that should be used to save changes</param>
        Private Sub SaveChangedPlans(context As Entities)
            ' All changed rows are loaded in one query and looked up by id.
            Dim changedIds = _changedPlans.Select(Function(x) x.Id)
            Dim targets = context.RaumreservierungsTischpläneSet.Where(
                Function(x) changedIds.Contains(x.ZuweisungUID)).ToDictionary(Function(x) x.ZuweisungUID,
                                                                              Function(x) x)
            Dim target As RaumreservierungsTischpläne = Nothing
            For Each plan In _changedPlans
                ' A changed plan whose row no longer exists is skipped without an error.
                If targets.TryGetValue(plan.Id, target) Then
                    target.Bezeichnung = plan.Name
                    target.GültigBis = plan.ValidUntil
                    target.GültigVon = plan.ValidFrom
                    target.Notiz = plan.Note
                    ' The reservation id is copied too, so a changed plan can be moved to another
                    ' reservation.
                    target.ReservierungUID = plan.ReservationId
                    target.TischplanUID = plan.SeatingPlanId
                End If
            Next
        End Sub

        ''' <summary>
        ''' Removes deleted plans
        ''' </summary>
        ''' <param name="context">The context that should be used to save changes</param>
        Private Sub SaveDeletedPlans(context As Entities)
            ' The rows are loaded first because RemoveRange needs the tracked entities; ids
            ' without a row are ignored.
            context.RaumreservierungsTischpläneSet.RemoveRange(
                context.RaumreservierungsTischpläneSet.Where(Function(x) _deletedPlans.Contains(x.ZuweisungUID)).ToList())
        End Sub

        ''' <summary>
        ''' Adds new plans
        ''' </summary>
        ''' <param name="context">The context that should be used to save changes</param>
        Private Sub SaveNewPlans(context As Entities)
            ' The plan's own id becomes the row key, so a new plan keeps the same id before and
            ' after saving.
            Dim newPlans As IEnumerable(Of RaumreservierungsTischpläne) =
                From plan In _newPlans
                Select New RaumreservierungsTischpläne With {.Bezeichnung = plan.Name,
                                                             .GültigBis = plan.ValidUntil,
                                                             .GültigVon = plan.ValidFrom,
                                                             .Notiz = plan.Note,
                                                             .ReservierungUID = plan.ReservationId,
                                                             .TischplanUID = plan.SeatingPlanId,
                                                             .ZuweisungUID = plan.Id}
            ' The projection is deferred and is enumerated here, so it reflects the new plans at
            ' the time of saving.
            context.RaumreservierungsTischpläneSet.AddRange(newPlans)
        End Sub

    End Class

End Namespace
