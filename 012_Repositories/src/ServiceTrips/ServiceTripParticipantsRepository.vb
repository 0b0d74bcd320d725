#Region "Imports"

Imports System.Data.Entity
Imports System.Linq.Expressions

Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.ServiceTrips

#End Region ' Imports

Namespace ServiceTrips

    ''' <summary>
    ''' Repository zur Verwaltung von Dienstfahrtteilnehmer.
    ''' </summary>
    <RepositoryComponent>
    Public Class ServiceTripParticipantsRepository
        Implements IServiceTripParticipantsRepository, IDataComponent

#Region "private properties"

        ''' <summary>
        ''' Die Kontext-Fabrikfunktion für den Zugriff auf die Datenbank.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Die Liste der neuen DienstfahrtTeilnehmer.
        ''' </summary>
        Dim _newParticipants As New HashSet(Of ServiceTripParticipant)

        ''' <summary>
        ''' Die Liste der geänderten DienstfahrtTeilnehmer.
        ''' </summary>
        Dim _changedParticipants As New HashSet(Of ServiceTripParticipant)

        ''' <summary>
        ''' Die Liste von zu löschenden DienstfahrtTeilnehmer.
        ''' </summary>
        Dim _deletedParticipants As New HashSet(Of Guid)

#End Region ' private properties

#Region "constructors"

        ''' <summary>
        ''' Erzeugt einen neuen ServiceTripParticipantsRepository.
        ''' </summary>
        ''' <param name="ContextFactory">Eine Funktion als Fabrik für Entities-Objekte.</param>
        Public Sub New(ContextFactory As Func(Of Entities))
            ' Fail here rather than at the first save or query, where the factory is first
            ' invoked.
            If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))
            _contextFactory = ContextFactory
        End Sub

#End Region ' constructors

#Region "methods"

        ''' <summary>
        ''' Fügt Teilnehmer hinzu.
        ''' </summary>
        ''' <param name="participant">Der Teilnehmer.</param>
        Public Sub Add(participant As ServiceTripParticipant) Implements IServiceTripParticipantsRepository.Add
            ' Only Nothing is ignored; a participant already queued for insert is not queued
            ' twice.
            If participant IsNot Nothing AndAlso Not _newParticipants.Contains(participant) Then
                _newParticipants.Add(participant)
            End If
        End Sub

        ''' <summary>
        ''' Löscht Teilnehmer
        ''' </summary>
        ''' <param name="participant">Der Teilnehmer.</param>
        Public Sub Delete(participant As ServiceTripParticipant) Implements IServiceTripParticipantsRepository.Delete
            If participant IsNot Nothing Then
                ' A participant still pending insert has no database row, so deleting it only
                ' drops the pending insert and queues no delete.
                If _newParticipants.Contains(participant) Then
                    _newParticipants.Remove(participant)
                Else
                    ' Drop any pending update so the same row is not both updated and removed.
                    _deletedParticipants.Add(participant.ParticipantUID)
                    If _changedParticipants.Contains(participant) Then
                        _changedParticipants.Remove(participant)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Markiert den Teilnehmer als verändert.
        ''' </summary>
        ''' <param name="participant">Der Teilnehmer.</param>
        Public Sub MarkAsChanged(participant As ServiceTripParticipant) Implements IServiceTripParticipantsRepository.MarkAsChanged
            If participant IsNot Nothing Then
                ' New participants are inserted with their current values, so they never need a
                ' separate update.
                If Not _newParticipants.Contains(participant) AndAlso
                   Not _changedParticipants.Contains(participant) Then
                    _changedParticipants.Add(participant)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Löscht alle zwischengespeicherten Änderungen.
        ''' </summary>
        Public Sub ClearChanges() Implements IServiceTripParticipantsRepository.ClearChanges,
                                             IRepository.ClearChanges
            _newParticipants.Clear()
            _changedParticipants.Clear()
            _deletedParticipants.Clear()
        End Sub

        ''' <summary>
        ''' Speichert die zwischengespeicherten Änderungen ab.
        ''' </summary>
        Public Sub SaveChanges() Implements IServiceTripParticipantsRepository.SaveChanges,
                                            IRepository.SaveChanges
            ' The context is used only for this save, and the connection is opened explicitly
            ' before any queries run.
            Using ctx = _contextFactory.Invoke
                ctx.Database.Connection.Open()
                SaveChanges(ctx)
                ctx.SaveChanges()
                ' Reached only if the database save succeeds; on an exception the pending sets
                ' stay intact for a retry.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Speichert die zwischengespeicherten Änderungen ab.
        ''' </summary>
        ''' <param name="context">Der aktuelle Datenkontext.</param>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            ' Writes nothing itself; the owner of the shared context commits, and the pending sets
            ' are kept until ClearChanges.
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Speichert die zwischengespeicherten Änderungen ab.
        ''' </summary>
        ''' <param name="context">Der aktuelle Datenkontext.</param>
        Public Sub SaveChanges(context As Entities)

            ' This only stages updates, deletes and inserts on the context; nothing reaches the
            ' database until the caller calls SaveChanges on it.
            If _changedParticipants.Count > 0 Then
                SaveChangedParticipants(context)
            End If

            If _deletedParticipants.Count > 0 Then
                SaveDeletedParticipants(context)
            End If

            If _newParticipants.Count > 0 Then
                SaveNewParticipants(context)
            End If

        End Sub

        ''' <summary>
        ''' Speichert neue Teilnehmer.
        ''' </summary>
        ''' <param name="context">Der aktuelle Datenkontext.</param>
        ''' <remarks>
        ''' Diese Methode erwartet einen gültigen Datenkontext.<br/>
        ''' </remarks>
        Private Sub SaveNewParticipants(context As Entities)

            ' AddRange enumerates the projection immediately, copying each participant's current
            ' values.
            context.DienstfahrtTeilnehmerSet.AddRange(
                _newParticipants.Select(Function(x) New DienstfahrtTeilnehmer With {
                        .BeschäftigungUID = x.EmploymentUID,
                        .FahrtUID = x.TripUID,
                        .Notiz = x.Note,
                        .Status = x.State,
                        .TeilnehmerUID = x.ParticipantUID
                        }))

        End Sub

        ''' <summary>
        ''' Speichert geänderte Teilnehmer.
        ''' </summary>
        ''' <param name="context">Der aktuelle Datenkontext.</param>
        ''' <remarks>
        ''' Diese Methode erwartet einen gültigen Datenkontext.<br/>
        ''' </remarks>
        Private Sub SaveChangedParticipants(context As Entities)

            Dim changedIds = From s In _changedParticipants Select s.ParticipantUID
            ' Loads every affected row in one query; ToDictionary throws if two rows share a
            ' TeilnehmerUID.
            Dim dbParticipants = (From s In context.DienstfahrtTeilnehmerSet
                                  Where changedIds.Contains(s.TeilnehmerUID)).ToDictionary(Function(s) s.TeilnehmerUID, Function(s) s)

            Dim dbParticipant As DienstfahrtTeilnehmer = Nothing
            For Each changedParticipant In _changedParticipants
                ' Participants with no matching row are skipped without error.
                If dbParticipants.TryGetValue(changedParticipant.ParticipantUID, dbParticipant) Then

                    With dbParticipant
                        .BeschäftigungUID = changedParticipant.EmploymentUID
                        .FahrtUID = changedParticipant.TripUID
                        .Notiz = changedParticipant.Note
                        .Status = changedParticipant.State
                        ' This writes back the dictionary key itself, so the row's key value does
                        ' not change.
                        .TeilnehmerUID = changedParticipant.ParticipantUID
                    End With

                End If
            Next

        End Sub

        ''' <summary>
        ''' Speichert gelöschte Teilnehmer.
        ''' </summary>
        ''' <param name="context">Der aktuelle Datenkontext.</param>
        ''' <remarks>
        ''' Diese Methode erwartet einen gültigen Datenkontext.<br/>
        ''' </remarks>
        Private Sub SaveDeletedParticipants(context As Entities)

            ' The rows are loaded and marked Deleted; UIDs without a row are ignored, and removal
            ' happens on the context's SaveChanges.
            context.DienstfahrtTeilnehmerSet.RemoveRange(
                From s In context.DienstfahrtTeilnehmerSet
                Where _deletedParticipants.Contains(s.TeilnehmerUID))

        End Sub

        ''' <summary>
        ''' Gibt alle Teilnehmer der angegebenen Dienstfahrt zurück.
        ''' </summary>
        ''' <param name="tripId">Die ID der Dienstfahrt.</param>
        ''' <returns>Eine Auflistung der Teilnehmer.</returns>
        Public Function GetTripParticipants(tripId As Guid) As IEnumerable(Of ServiceTripParticipant) Implements IServiceTripParticipantsRepository.GetTripParticipants

            Dim result As IEnumerable(Of ServiceTripParticipant)
            Using ctx = _contextFactory.Invoke
                ctx.SetAsReadOnly()
                ctx.Database.Connection.Open()
                Dim query = GetParticipants(ctx)
                ' ToList runs the query before the context is disposed; returning the deferred
                ' query would fail once the Using block ends.
                result = (From s In query
                          Where s.TripUID = tripId).ToList
            End Using

            Return result

        End Function

        ''' <summary>
        ''' Gibt alle Teilnehmer zurück.
        ''' </summary>
        ''' <param name="context">Der aktuelle Datenkontext.</param>
        ''' <returns>Ein  <see cref="IQueryable(Of ServiceTripParticipant)"></see>.</returns>
        Private Function GetParticipants(context As Entities) As IQueryable(Of ServiceTripParticipant)

            ' Employments with no ADR row are dropped by the inner join, and an employee with
            ' several ADR rows yields one row per ADR row. The photo is left-joined by its key, as
            ' the MySQL provider can't translate a FirstOrDefault here, and Icon stays Nothing when
            ' there is none.
            Dim employees = From x In context.ADR_BeschäftigungenSet
                            Join adr In context.ADRSet On x.MitarbeiterUID Equals adr.MitarbeiterUID
                            Group Join f In context.ADR_FotosSet On x.MitarbeiterUID Equals f.MitarbeiterUID Into images = Group
                            From image In images.DefaultIfEmpty()
                            Select x.BeschäftigungUID, adr.Rufname, Icon = If(image Is Nothing, Nothing, image.FotoKlein)

            ' Also an inner join, so participants whose employment is missing from the employee
            ' query are not returned.
            Return context.DienstfahrtTeilnehmerSet.
                    Join(employees,
                         Function(x) x.BeschäftigungUID,
                         Function(emp) emp.BeschäftigungUID,
                         Function(x, emp) New ServiceTripParticipant With {
                             .EmploymentUID = x.BeschäftigungUID,
                             .EmploymentName = emp.Rufname,
                             .EmploymentIcon = emp.Icon,
                             .Note = x.Notiz,
                             .ParticipantUID = x.TeilnehmerUID,
                             .State = CType(x.Status, DienstfahrtTeilnehmerStatus),
                             .TripUID = x.FahrtUID
                         })

        End Function

#End Region ' methods

    End Class

End Namespace
