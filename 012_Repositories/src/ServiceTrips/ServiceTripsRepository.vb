' Keeps a unit of work for service trips and writes it through an Entity Framework context. Add,
' Delete and MarkAsChanged only record trips in three in-memory sets, and nothing reaches the
' database until a SaveChanges overload runs. The parameterless SaveChanges uses its own context,
' applies pending updates, then deletes, then inserts, commits, and clears the sets. The
' DataComponentContext overload only stages the same work in a context the caller commits. The
' read methods open a fresh context each time and turn the results into lists before the context
' is disposed.
Option Explicit On
Option Strict On

Imports Models
Imports Models.ServiceTrips
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports EntitiesModel = Lorvator.DataModels.HumanResources.Entities
Imports DBModel = Lorvator.DataModels.HumanResources

Namespace ServiceTrips

    <RepositoryComponent>
    Partial Public Class ServiceTripsRepository
        Implements IServiceTripsRepository, IDataComponent

        ''' <summary>
        ''' The factory is called once per save or read, and each context it returns is disposed by
        ''' a Using block, so the repository never holds a context between calls.
        ''' </summary>
        Public Sub New(ContextFactory As Func(Of EntitiesModel))
            If ContextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(ContextFactory))
            End If
            _contextFactory = ContextFactory
        End Sub

        Private ReadOnly _contextFactory As Func(Of EntitiesModel)
        ''' <summary>
        ''' Holds trips that are not in the database yet. Membership in this set and in the changed
        ''' set follows ServiceTrip's own equality.
        ''' </summary>
        Private _newTrips As New HashSet(Of ServiceTrip)
        Private _changedTrips As New HashSet(Of ServiceTrip)
        ''' <summary>
        ''' Deletions are kept by TripUID alone, because deleting needs only the key.
        ''' </summary>
        Private _deletedTrips As New HashSet(Of Guid)

#Region "IServiceTripsProvider"

        Public Sub Add(trip As ServiceTrip) Implements IServiceTripsRepository.Add
            ' Null trips are ignored. A trip added twice is stored once.
            If trip Is Nothing OrElse _newTrips.Contains(trip) Then Exit Sub
            _newTrips.Add(trip)
        End Sub

        Public Sub Delete(trip As ServiceTrip) Implements IServiceTripsRepository.Delete
            If trip Is Nothing Then Exit Sub
            ' Deleting a trip that was added but never saved just drops it, so nothing is written
            ' for it. Otherwise its key is queued for deletion and any pending update is dropped,
            ' so the row is not updated just before it is removed.
            If _newTrips.Contains(trip) Then
                _newTrips.Remove(trip)
            Else
                _deletedTrips.Add(trip.TripUID)
                If _changedTrips.Contains(trip) Then _changedTrips.Remove(trip)
            End If
        End Sub

        Public Sub MarkAsChanged(trip As ServiceTrip) Implements IServiceTripsRepository.MarkAsChanged
            ' Trips pending insertion are not marked as changed, because the insert copies their
            ' values at save time anyway.
            If trip Is Nothing OrElse _changedTrips.Contains(trip) OrElse _newTrips.Contains(trip) Then Exit Sub
            _changedTrips.Add(trip)
        End Sub

        ''' <summary>
        ''' Drops all pending work without touching the database.
        ''' </summary>
        Public Sub ClearChanges() Implements IRepository.ClearChanges, IServiceTripsRepository.ClearChanges
            _newTrips.Clear()
            _changedTrips.Clear()
            _deletedTrips.Clear()
        End Sub

        Public Sub SaveChanges() Implements IRepository.SaveChanges, IServiceTripsRepository.SaveChanges
            ' The connection is opened explicitly so every query in this save uses one connection.
            ' ClearChanges runs only after context.SaveChanges returns, so if the commit throws,
            ' the pending sets remain and a later save can try again.
            Using context = _contextFactory()
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Only stages entities in the shared context. It neither commits nor clears the pending
        ''' sets, so the caller must do both once its own save succeeds.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Updates run first, then deletes, then inserts, all staged in one context. Each step is
        ''' skipped when its set is empty, which avoids a query with an empty key list.
        ''' </summary>
        Public Sub SaveChanges(context As EntitiesModel)
            If _changedTrips.Count > 0 Then SaveChangedTrips(context)
            If _deletedTrips.Count > 0 Then SaveDeletedTrips(context)
            If _newTrips.Count > 0 Then SaveNewTrips(context)
        End Sub

        Private Sub SaveNewTrips(context As EntitiesModel)
            ' Every new trip becomes one entity. A null StartLocation or DestinationLocation
            ' leaves both of that end's coordinates null through the ?. operator.
            Dim ts = From x In _newTrips
                     Select New DBModel.Dienstfahrten With {
                        .Abrechnungstyp = x.SettlementTyp,
        .AnkunftInfo = x.DestinationInfo,
        .AnkunftLatitude = x.DestinationLocation?.Latitude,
        .AnkunftLinkTyp = x.DestinationLinkTyp,
        .AnkunftLinkUID = x.DestinationLinkUID,
        .AnkunftLongitude = x.DestinationLocation?.Longitude,
        .AnkunftOrt = x.DestinationPlace,
        .AnkunftPLZ = x.DestinationPostCode,
        .AnkunftStrasse = x.DestinationStreet,
        .AnkunftzeitIst = x.DestinationTime,
        .AnkunftzeitPlan = x.DestinationTimePlan,
        .AutopräsenzStatusUID = x.CarPresenceStateUID,
        .AutopräsenzTyp = x.CarPresenceTyp,
        .Bezeichnung = x.Name,
        .DauerIst = x.Duration,
        .DauerPlan = x.PlannedDuration,
        .EntfernungIst = x.Distance,
        .EntfernungPlan = x.PlannedDistance,
        .FahrtUID = x.TripUID,
        .Farbe = x.Color,
        .GruppeUID = x.GroupUID,
        .InKalendarAnzeigen = x.DisplayInCalendar,
        .KategorieUID = x.CategoryUID,
        .KostenDauer = x.CostsDuration,
        .KostenEntfernung = x.CostsDistance,
        .Kürzel = x.ShortName,
        .LinkTyp = x.LinkTyp,
        .LinkUID = x.LinkUID,
        .LohnDauer = x.WageDuration,
        .LohnEntfernung = x.WageDistance,
        .StartInfo = x.StartInfo,
        .StartLatitude = x.StartLocation?.Latitude,
        .StartLinkTyp = x.StartLinkTyp,
        .StartLinkUID = x.StartLinkUID,
        .StartLongitude = x.StartLocation?.Longitude,
        .StartOrt = x.StartPlace,
        .StartPLZ = x.StartPostCode,
        .StartStrasse = x.StartStreet,
        .StartzeitIst = x.StartTime,
        .StartzeitPlan = x.StartTimePlan
    }
            ' AddRange enumerates the query and marks the entities as added. The rows are inserted
            ' when the context is saved.
            context.DienstfahrtenSet.AddRange(ts)
        End Sub

        Private Sub SaveChangedTrips(context As EntitiesModel)
            ' The keys stay a deferred sequence over the set. The Contains inside the query
            ' becomes a single SQL IN list, so only the changed rows are loaded.
            Dim changedIds = _changedTrips.Select(Function(x) x.TripUID)
            Dim trips = (From s In context.DienstfahrtenSet
                         Where changedIds.Contains(s.FahrtUID)
                         Select s).ToDictionary(Function(s) s.FahrtUID, Function(s) s)
            Dim trip As DBModel.Dienstfahrten = Nothing
            For Each changed In _changedTrips
                ' A changed trip whose row no longer exists has no dictionary entry and is skipped
                ' silently. FahrtUID is not reassigned, so an update never changes the key.
                If trips.TryGetValue(changed.TripUID, trip) Then
                    ' The loaded entity is tracked by the context. These assignments are detected
                    ' as modifications and written when the context is saved.
                    With trip
                        .Abrechnungstyp = changed.SettlementTyp
                        .AnkunftInfo = changed.DestinationInfo
                        .AnkunftLatitude = changed.DestinationLocation?.Latitude
                        .AnkunftLinkTyp = changed.DestinationLinkTyp
                        .AnkunftLinkUID = changed.DestinationLinkUID
                        .AnkunftLongitude = changed.DestinationLocation?.Longitude
                        .AnkunftOrt = changed.DestinationPlace
                        .AnkunftPLZ = changed.DestinationPostCode
                        .AnkunftStrasse = changed.DestinationStreet
                        .AnkunftzeitIst = changed.DestinationTime
                        .AnkunftzeitPlan = changed.DestinationTimePlan
                        .AutopräsenzStatusUID = changed.CarPresenceStateUID
                        .AutopräsenzTyp = changed.CarPresenceTyp
                        .Bezeichnung = changed.Name
                        .DauerIst = changed.Duration
                        .DauerPlan = changed.PlannedDuration
                        .EntfernungIst = changed.Distance
                        .EntfernungPlan = changed.PlannedDistance
                        .Farbe = changed.Color
                        .GruppeUID = changed.GroupUID
                        .InKalendarAnzeigen = changed.DisplayInCalendar
                        .KategorieUID = changed.CategoryUID
                        .KostenDauer = changed.CostsDuration
                        .KostenEntfernung = changed.CostsDistance
                        .Kürzel = changed.ShortName
                        .LinkTyp = changed.LinkTyp
                        .LinkUID = changed.LinkUID
                        .LohnDauer = changed.WageDuration
                        .LohnEntfernung = changed.WageDistance
                        .StartInfo = changed.StartInfo
                        .StartLatitude = changed.StartLocation?.Latitude
                        .StartLinkTyp = changed.StartLinkTyp
                        .StartLinkUID = changed.StartLinkUID
                        .StartLongitude = changed.StartLocation?.Longitude
                        .StartOrt = changed.StartPlace
                        .StartPLZ = changed.StartPostCode
                        .StartStrasse = changed.StartStreet
                        .StartzeitIst = changed.StartTime
                        .StartzeitPlan = changed.StartTimePlan
                    End With
                End If
            Next
        End Sub

        Private Sub SaveDeletedTrips(context As EntitiesModel)
            ' Participant rows for the deleted trips are removed before the trips themselves. Each
            ' RemoveRange runs its query when it enumerates it, using the key set as an IN list.
            context.DienstfahrtTeilnehmerSet.RemoveRange(From s In context.DienstfahrtTeilnehmerSet Where _deletedTrips.Contains(s.FahrtUID))
            context.DienstfahrtenSet.RemoveRange(From s In context.DienstfahrtenSet Where _deletedTrips.Contains(s.FahrtUID))
        End Sub

        ''' <summary>
        ''' The stored trips, the reverse of SaveNewTrips without the coordinates; the query runs
        ''' when the caller enumerates it.
        ''' </summary>
        Private Shared Function GetServiceTrips(context As EntitiesModel) As IQueryable(Of ServiceTrip)
            Return context.DienstfahrtenSet.Select(Function(x) New ServiceTrip With {
                .SettlementTyp = CType(x.Abrechnungstyp, HumanResourcesEnums.DienstfahrtenAbrechnungstypen), .DestinationInfo = x.AnkunftInfo, .DestinationLinkTyp = CType(x.AnkunftLinkTyp, HumanResourcesEnums.AdressLinkTypen),
                .DestinationLinkUID = x.AnkunftLinkUID, .DestinationPlace = x.AnkunftOrt, .DestinationPostCode = x.AnkunftPLZ,
                .DestinationStreet = x.AnkunftStrasse, .DestinationTime = x.AnkunftzeitIst,
                .DestinationTimePlan = x.AnkunftzeitPlan, .CarPresenceStateUID = x.AutopräsenzStatusUID,
                .CarPresenceTyp = CType(x.AutopräsenzTyp, HumanResourcesEnums.AutoPräsenzTyp), .Name = x.Bezeichnung, .Duration = x.DauerIst,
                .PlannedDuration = x.DauerPlan, .Distance = x.EntfernungIst, .PlannedDistance = x.EntfernungPlan,
                .TripUID = x.FahrtUID, .Color = x.Farbe, .GroupUID = x.GruppeUID, .DisplayInCalendar = CType(x.InKalendarAnzeigen, HumanResourcesEnums.DienstfahrtInKalenderAnzeigen),
                .CategoryUID = x.KategorieUID, .CostsDuration = x.KostenDauer, .CostsDistance = x.KostenEntfernung,
                .ShortName = x.Kürzel, .LinkTyp = CType(x.LinkTyp, HumanResourcesEnums.DienstfahrtLinkTypen), .LinkUID = x.LinkUID, .WageDuration = x.LohnDauer,
                .WageDistance = x.LohnEntfernung, .StartInfo = x.StartInfo, .StartLinkTyp = CType(x.StartLinkTyp, HumanResourcesEnums.AdressLinkTypen),
                .StartLinkUID = x.StartLinkUID, .StartPlace = x.StartOrt, .StartPostCode = x.StartPLZ,
                .StartStreet = x.StartStrasse, .StartTime = x.StartzeitIst, .StartTimePlan = x.StartzeitPlan})
        End Function

        Public Function GetServiceTrips(linkTyp As HumanResourcesEnums.DienstfahrtLinkTypen, linkId As Guid) As IEnumerable(Of ServiceTrip) Implements IServiceTripsRepository.GetServiceTrips
            Using Context = _contextFactory()
                ' ToList runs the query while the context is still open. Returning the unevaluated
                ' query would fail once the Using block disposes the context. The Where is added
                ' to the shared projection, so the filter runs in SQL.
                Context.SetAsReadOnly
                Context.Database.Connection.Open()
                Return GetServiceTrips(Context).Where(Function(s) s.LinkTyp = linkTyp AndAlso s.LinkUID = linkId).ToList
            End Using
        End Function

        Public Function GetMeetingCalendarServiceTrips(meetingId As IEnumerable(Of Guid), employmentId As Guid) As IEnumerable(Of ServiceTrip) Implements IServiceTripsRepository.GetMeetingCalendarServiceTrips
            Using Context = _contextFactory()
                Context.SetAsReadOnly
                Context.Database.Connection.Open()
                ' This query is not run by itself. It is embedded as a subquery in the final
                ' filter and limits the result to trips the employment takes part in.
                Dim participatedTrip = (From s In Context.DienstfahrtTeilnehmerSet
                                        Where s.BeschäftigungUID = employmentId
                                        Select s.FahrtUID)
                ' A trip is returned only if it is shown in the calendar, is linked to a meeting,
                ' its meeting is in meetingId, and the employment takes part in it. For example,
                ' if the employment takes part in trips T1 and T2, and T1 is a displayed trip
                ' linked to meeting M1 while T2 is linked to a meeting not in the list, then only
                ' T1 is returned when meetingId holds M1. An empty meetingId returns no trips.
                Return GetServiceTrips(Context).Where(Function(s) s.DisplayInCalendar = HumanResourcesEnums.DienstfahrtInKalenderAnzeigen.Anzeigen AndAlso s.LinkTyp = HumanResourcesEnums.DienstfahrtLinkTypen.Meeting AndAlso meetingId.Contains(s.LinkUID) AndAlso participatedTrip.Contains(s.TripUID)).ToList
            End Using
        End Function

#End Region

    End Class

End Namespace
