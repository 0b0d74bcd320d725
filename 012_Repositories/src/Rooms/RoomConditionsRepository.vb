Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.Rooms

Namespace Rooms

    ''' <summary>
    ''' Ein Repository zum Zugriff auf und das Zwischenspeichern von Daten zu Raumkonditionen.
    ''' </summary>
    <RepositoryComponent>
    Public Class RoomConditionsRepository
        Implements IRoomConditionsRepository, IDataComponent

        ''' <summary>
        ''' Enthält geänderte Raumkonditionen, die noch nicht mit der Datenbank synchronisiert
        ''' wurden.
        ''' </summary>
        Private ReadOnly _changedConditions As HashSet(Of RoomCondition) = New HashSet(Of RoomCondition)()

        ''' <summary>
        ''' IDs von zu löschenden Raumkonditionen, die noch nicht mit der Datenbank synchronisiert
        ''' wurden.
        ''' </summary>
        Private ReadOnly _deletedConditions As HashSet(Of Guid) = New HashSet(Of Guid)()

        ''' <summary>
        ''' Enthält Raumkonditionen, ie neu angelegt wurden, aber noch nicht mit der Datenbank
        ''' synchronisiert wurden.
        ''' </summary>
        Private ReadOnly _newConditions As HashSet(Of RoomCondition) = New HashSet(Of RoomCondition)()

        ''' <summary>
        ''' Eine Funktion, stellt einen <see cref="Entities"/> bereit.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Erzeugt ein neues <see cref="RoomConditionsRepository"/>.
        ''' </summary>
        ''' <param name="contextFactory">Eine Funktion, die einen Kontext bereitstellt, in dem Daten
        ''' abgefragt werden können.</param>
        ''' <exception cref="ArgumentNullException">Wird geworfen, wenn <paramref name="contextFactory"/> 
        ''' <c>null</c> ist.</exception>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        ''' <inheritdoc cref="IRoomConditionsRepository.Add"/>
        Public Sub Add(condition As RoomCondition) Implements IRoomConditionsRepository.Add
            ' Nothing is added for a missing condition; the call is silently ignored.
            If condition Is Nothing Then Return

            _newConditions.Add(condition)
        End Sub

        ''' <inheritdoc cref="IRoomConditionsRepository.Delete"/>
        Public Sub Delete(condition As RoomCondition) Implements IRoomConditionsRepository.Delete
            ' Deleting the same condition twice has no further effect.
            If condition Is Nothing OrElse _deletedConditions.Contains(condition.Id) Then Return

            ' A condition that was added but never saved is simply dropped from the new set, so no
            ' delete is issued for a row that does not exist.
            If _newConditions.Contains(condition) Then _newConditions.Remove(condition) _
            Else _deletedConditions.Add(condition.Id)

            ' A deleted condition must not also be updated, so its pending change is discarded.
            _changedConditions.Remove(condition)
        End Sub

        ''' <inheritdoc cref="IRoomConditionsRepository.MarkAsChanged"/>
        Public Sub MarkAsChanged(condition As RoomCondition) Implements IRoomConditionsRepository.MarkAsChanged
            ' New conditions are inserted with their current values anyway, so tracking them as
            ' changed as well would list them twice in GetRoomConditions.
            If condition Is Nothing OrElse _newConditions.Contains(condition) Then Return

            ' A deleted condition must not be updated again.
            If _deletedConditions.Contains(condition.Id) Then Return

            _changedConditions.Add(condition)
        End Sub

        ''' <inheritdoc cref="IRoomConditionsRepository.GetRoomConditions"/>
        Public Function GetRoomConditions(roomId As Guid) As IList(Of RoomCondition) _
                Implements IRoomConditionsRepository.GetRoomConditions
            ' Changed conditions are left out of the database result because their local copies
            ' are appended later; deleted ones are left out so they no longer appear before the
            ' save.
            Dim excludedIds = _changedConditions.Select(Function(x) x.Id).Union(_deletedConditions)
            Dim conditions = GetDbConditions(Function(x) x.RaumUID = roomId AndAlso Not excludedIds.Contains(x.KonditionUID))


            ' The result holds the database rows first, then the new conditions, then the changed
            ' ones, each filtered to the same room.
            AddLocalConditions(conditions, Function(x) x.RoomId = roomId)

            Return conditions
        End Function

        ''' <summary>
        ''' Ruft Raumkonditionen aus der Datenbank in einem neuen Kontext ab.
        ''' </summary>
        ''' <param name="query">Der Filter für die Suche.</param>
        ''' <returns>Die gefundenen Raumkonditionen.</returns>
        Private Function GetDbConditions(query As Expression(Of Func(Of Raumkonditionen, Boolean))) _
                As List(Of RoomCondition)
            Using context = _contextFactory()
                ' The context is only used for reading and is disposed after the query, so the
                ' returned objects are not tracked by it.
                context.SetAsReadOnly()
                Return GetDbConditions(context, query)
            End Using
        End Function

        ''' <summary>
        ''' Ruft Raumkonditionen aus der Datenbank in einem bestehenden Kontext ab.
        ''' </summary>
        ''' <param name="context">Der Datenkontext, in dem gesucht werden soll.</param>
        ''' <param name="query">Der Filter für die Suche.</param>
        ''' <returns>Die gefundenen Raumkonditionen.</returns>
        Private Function GetDbConditions(context As Entities,
                                         query As Expression(Of Func(Of Raumkonditionen, Boolean))) _
                As List(Of RoomCondition)
            ' ToList runs the query before the calling method disposes the context.
            Return (From cond In context.RaumkonditionenSet.Where(query)
                    Select New RoomCondition() With {
                        .DefaultPrice = cond.Standardpreis,
                        .DefaultPriceInterval = CType(cond.StandardpreisZeitraum, HumanResourcesEnums.Rooms.PriceIntervals),
                        .Id = cond.KonditionUID,
                        .MaximumPersons = cond.PersonenMax,
                        .MinimumPersons = cond.PersonenMin,
                        .RoomId = cond.RaumUID,
                        .ValidFrom = cond.GültigAb
                    }).ToList()
        End Function

        ''' <summary>
        ''' Ergänzt eine Liste von Raumkonditionen um die lokal gespeicherten Änderungen.
        ''' </summary>
        ''' <param name="conditions">Die Konditionsliste.</param>
        ''' <param name="query">Der Filter, anhand dessen Konditionen ausgewählt werden.</param>
        Private Sub AddLocalConditions(conditions As List(Of RoomCondition), query As Func(Of RoomCondition, Boolean))
            ' Nothing is local, so the database result is returned unchanged.
            If _newConditions.Count = 0 AndAlso _changedConditions.Count = 0 Then Return

            conditions.AddRange(_newConditions.Where(query))
            conditions.AddRange(_changedConditions.Where(query))
        End Sub

        ''' <inheritdoc cref="IRoomConditionsRepository.ClearChanges"/>
        Public Sub ClearChanges() Implements IRoomConditionsRepository.ClearChanges, IRepository.ClearChanges
            _changedConditions.Clear()
            _deletedConditions.Clear()
            _newConditions.Clear()
        End Sub

        ''' <inheritdoc cref="IDataComponent.SaveChanges"/>
        Public Sub SaveChanges() Implements IDataComponent.SaveChanges
            ' nothing to do
        End Sub

        ''' <inheritdoc cref="IDataComponent.SaveChanges(DataComponentContext)"/>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Speichert alle lokal gespeicherten Änderungen im angegebenen Datenkontext.
        ''' </summary>
        ''' <param name="context">Der Datenkontext, in dem die Änderungen gespeichert werden
        ''' sollen.</param>
        Public Sub SaveChanges(context As Entities)
            ' The edits are only staged in the given context and nothing is written until the
            ' caller saves that context. The pending sets are not emptied here, so ClearChanges
            ' must follow a successful save, or the same edits are staged again on the next call.
            If _changedConditions.Count > 0 Then SaveChangedConditions(context)
            If _deletedConditions.Count > 0 Then SaveDeletedConditions(context)
            If _newConditions.Count > 0 Then SaveNewConditions(context)
        End Sub

        ''' <summary>
        ''' Speichert geänderte Raumkonditionen in der Datenbank.
        ''' </summary>
        ''' <param name="context">Der Datenkontext in der Raumkonditionen gespeichert werden
        ''' sollen.</param>
        Private Sub SaveChangedConditions(context As Entities)
            Dim changedIds = _changedConditions.Select(Function(x) x.Id)

            ' Loads all affected rows in one query instead of one query per changed condition.
            Dim dbMap = context.RaumkonditionenSet.Where(Function(x) changedIds.Contains(x.KonditionUID)) _
                .ToDictionary(Function(x) x.KonditionUID, Function(x) x)

            Dim dbCond As Raumkonditionen = Nothing

            For Each localCond In _changedConditions
                ' Changed conditions whose row no longer exists in the database are skipped
                ' without an error.
                If Not dbMap.TryGetValue(localCond.Id, dbCond) Then Continue For

                dbCond.GültigAb = localCond.ValidFrom
                dbCond.PersonenMax = localCond.MaximumPersons
                dbCond.PersonenMin = localCond.MinimumPersons
                dbCond.RaumUID = localCond.RoomId
                dbCond.Standardpreis = localCond.DefaultPrice
                dbCond.StandardpreisZeitraum = localCond.DefaultPriceInterval
            Next
        End Sub

        ''' <summary>
        ''' Löscht Raumkonditionen aus der Datenbank.
        ''' </summary>
        ''' <param name="context">Der Datenkontext, aus dem Raumkonditionen gelöscht werden
        ''' sollen.</param>
        Private Sub SaveDeletedConditions(context As Entities)
            context.RaumkonditionenSet.RemoveRange((From c In context.RaumkonditionenSet
                                                    Where _deletedConditions.Contains(c.KonditionUID)).ToList())
        End Sub

        ''' <summary>
        ''' Speichert neue Raumkonditionen in der Datenbank.
        ''' </summary>
        ''' <param name="context">Der Datenkontext in der Raumkonditionen gespeichert werden
        ''' sollen.</param>
        Private Sub SaveNewConditions(context As Entities)
            ' The projection is lazy and runs when AddRange enumerates it, creating one new row
            ' per pending condition with its id taken over.
            Dim newDbConditions = _newConditions.Select(
                Function(cond) New Raumkonditionen() With {
                        .GültigAb = cond.ValidFrom,
                        .KonditionUID = cond.Id,
                        .PersonenMax = cond.MaximumPersons,
                        .PersonenMin = cond.MinimumPersons,
                        .RaumUID = cond.RoomId,
                        .Standardpreis = cond.DefaultPrice,
                        .StandardpreisZeitraum = cond.DefaultPriceInterval
                    })

            context.RaumkonditionenSet.AddRange(newDbConditions)
        End Sub

    End Class

End Namespace
