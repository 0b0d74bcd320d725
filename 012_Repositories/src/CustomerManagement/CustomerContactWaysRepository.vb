' Keeps pending additions, edits and deletions of contact ways in memory, overlays them on
' database rows when reading, and writes them back in one pass. Add, MarkAsChanged and Delete only
' update three sets. GetContactWays reads rows through GetWays, drops rows whose IDs are pending
' as changed or deleted, then appends the pending changed and new ways for the requested contacts.
' SaveChanges applies edits, then deletions, then inserts to a context. The parameterless overload
' commits and clears the sets, while the overloads taking a context leave committing and clearing
' to the caller.
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports ViewModels.Listing.CustomerManagement

Namespace CustomerManagement
    Public Class CustomerContactWaysRepository
        Implements IContactWaysRepository

#Region "Private Fields"

#Region "Factory"

        ''' <summary>
        ''' Invoked once per parameterless read or save, and each context it returns is disposed by
        ''' a Using block; the overloads that take a context never call it.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

#End Region

#Region "Changed Entities"

        ''' <summary>
        ''' Membership follows ContactWay's own equality, so marking the same instance twice stores
        ''' it once; whether two instances with one UID count as equal depends on that type.
        ''' </summary>
        Private ReadOnly _changedWays As New HashSet(Of Models.CustomerManagement.ContactWay)

        ''' <summary>
        ''' Only IDs are held, because deletions are matched against database rows by KontakUID.
        ''' </summary>
        Private ReadOnly _deletedWays As New HashSet(Of Guid)
        ''' <summary>
        ''' Ways created in memory that have no database row until SaveNewWays inserts them.
        ''' </summary>
        Private ReadOnly _newWays As New HashSet(Of Models.CustomerManagement.ContactWay)

#End Region

#End Region

#Region "Constructor"

        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory

        End Sub

#End Region

#Region "Public Methods"

#Region "Changes"

        Public Sub Add(way As Models.CustomerManagement.ContactWay) Implements IContactWaysRepository.Add

            If way IsNot Nothing AndAlso Not _newWays.Contains(way) Then _newWays.Add(way)

        End Sub

        Public Sub Delete(way As Models.CustomerManagement.ContactWay) Implements IContactWaysRepository.Delete

            If way IsNot Nothing Then

                ' A way that was added but never saved is simply dropped from the new set, so no
                ' delete is issued for a row that never existed; otherwise its ID is queued for
                ' removal.
                If _newWays.Contains(way) Then _newWays.Remove(way) Else _deletedWays.Add(way.ContactWayUID)
                ' Removing it from the changed set keeps a deleted way from being updated on save
                ' or returned by GetContactWays.
                _changedWays.Remove(way)

            End If

        End Sub

        Public Sub MarkAsChanged(way As Models.CustomerManagement.ContactWay) Implements IContactWaysRepository.MarkAsChanged

            ' Marking a new, unsaved way as changed puts it in both sets; on save SaveChangedWays
            ' finds no row for it and skips it, and SaveNewWays inserts it with its current
            ' values.
            If way IsNot Nothing AndAlso Not _changedWays.Contains(way) Then _changedWays.Add(way)

        End Sub

#End Region

#Region "Get data"

        ''' <summary>
        ''' Example: for contacts {A}, with rows W1 and W2 for A, W2 marked changed and W3 added for
        ''' A, the query returns W1 only and then W2 and W3 are appended from memory, giving W1, W2,
        ''' W3.
        ''' </summary>
        Public Function GetContactWays(customerContactIds As IEnumerable(Of Guid)) As IList(Of Models.CustomerManagement.ContactWay) Implements IContactWaysRepository.GetContactWays

            ' A null ID list yields an empty array without creating a context.
            If customerContactIds Is Nothing Then Return New Models.CustomerManagement.ContactWay() {}

            Using context = _contextFactory.Invoke

                context.SetAsReadOnly()

                ' get all changed and deleted contact ways and their contacts for later filtering
                Dim changedAndDeletedContactWaysAndContactIDs = _changedWays.Select(Function(x) x.ContactWayUID).Union(_deletedWays)

                ' Get the ways from database.
                ' 1st filtering of ways by contacts
                Dim ways = GetWays(context). _
                                          Where(
                                            Function(x) customerContactIds.Contains(x.ContactUID) AndAlso
                                                        Not changedAndDeletedContactWaysAndContactIDs.Contains(x.ContactWayUID)
                                          ). _
                                          ToList

                ' Get the changed and new ways and extend the service ways.
                ' 2nd filtering of the changed ways by contacts
                Dim changedAndNewWays = _changedWays.Union(_newWays).
                                                 Where(Function(x) Not _deletedWays.Contains(x.ContactWayUID) AndAlso
                                                                   customerContactIds.Contains(x.ContactUID))

                ' In-memory ways come after the database rows, so the result is not ordered by
                ' SortId.
                ways.AddRange(changedAndNewWays)

                Return ways

            End Using

        End Function

        ''' <summary>
        ''' Same merge as the overload above, but on the caller's context, which is neither disposed
        ''' nor set read-only here.
        ''' </summary>
        Public Function GetContactWays(context As Entities, customerContactIds As IEnumerable(Of Guid)) As IList(Of Models.CustomerManagement.ContactWay)

            If customerContactIds Is Nothing Then Return New Models.CustomerManagement.ContactWay() {}

            ' get all changed and deleted contact ways and their contacts for later filtering
            Dim changedAndDeletedContactWaysAndContactIDs = _changedWays.Select(Function(x) x.ContactWayUID).Union(_deletedWays)

            ' Get the ways from database.
            ' 1st filtering of ways by contacts
            Dim ways = GetWays(context). _
                                      Where(
                                            Function(x) customerContactIds.Contains(x.ContactUID) AndAlso
                                                        Not changedAndDeletedContactWaysAndContactIDs.Contains(x.ContactWayUID)
                                      ). _
                                      ToList

            ' Get the changed and new ways and extend the service ways.
            ' 2nd filtering of the changed ways by contacts
            Dim changedAndNewWays = _changedWays.Union(_newWays).
                                                 Where(Function(x) Not _deletedWays.Contains(x.ContactWayUID) AndAlso
                                                                   customerContactIds.Contains(x.ContactUID))

            ways.AddRange(changedAndNewWays)

            Return ways

        End Function

        Private Function GetWays(context As Entities) As IQueryable(Of Models.CustomerManagement.ContactWay)

            Return (From x In context.AnsprechpartnerKontakteSet
                    Select x,
                           state = x.Statuswerte
                   ).
                    Select(Function(x) New Models.CustomerManagement.ContactWay With {
                                    .ContactAddress = x.x.Kontakt,
                                    .ContactUID = x.x.AnsprechpartnerUID,
                                    .ContactWayUID = x.x.KontakUID,
                                    .Info = x.x.Info,
                                    .Note = x.x.Notiz,
                                    .SortId = x.x.SortId,
                                    .StateColor = If(x.state Is Nothing, -1, x.state.Farbe),
                                    .StateName = x.state.Bezeichnung,
                                    .StateShortname = x.state.Kürzel,
                                    .StateUID = x.x.StatusUID,
                                    .Type = x.x.Typ,
                                    .ValidFrom = x.x.GültigAb,
                                    .ValidTo = x.x.GültigBis})

        End Function

#End Region

#Region "Clear & Save changes"

        ''' <summary>
        ''' Deletes the changes
        ''' </summary>
        Public Sub ClearChanges() Implements IContactWaysRepository.ClearChanges

            ' Discards every pending change without touching the database.
            _changedWays.Clear()
            _deletedWays.Clear()
            _newWays.Clear()

        End Sub

        ''' <summary>
        ''' Saves all changes
        ''' </summary>
        Public Sub SaveChanges() Implements IContactWaysRepository.SaveChanges

            Using context = _contextFactory.Invoke
                ' Opening the connection up front keeps one connection for the lookups in
                ' SaveChangedWays and SaveDeletedWays and for the final commit.
                context.Database.Connection.Open()

                ' Changes are staged on the context first and committed by the next call.
                SaveChanges(context)
                context.SaveChanges()

                ' The sets are cleared only after the commit succeeds; if SaveChanges throws, the
                ' pending changes remain and can be saved again.
                ClearChanges()
            End Using

        End Sub

        Public Sub SaveChanges(context As Entities)

            ' Each step runs only when its set is non-empty, which avoids a database query for
            ' empty sets.
            If _changedWays.Count > 0 Then SaveChangedWays(context)
            If _deletedWays.Count > 0 Then SaveDeletedWays(context)
            If _newWays.Count > 0 Then SaveNewWays(context)

        End Sub

        ''' <summary>
        ''' Loads the affected rows in one query keyed by KontakUID, then copies every field from
        ''' the in-memory way onto the tracked entity.
        ''' </summary>
        Private Sub SaveChangedWays(context As Entities)

            Dim changedWayIds = _changedWays.Select(Function(y) y.ContactWayUID)

            ' get DB entities
            Dim cwGroup = (From x In context.AnsprechpartnerKontakteSet
                           Where changedWayIds.Contains(x.KontakUID)
                          ).ToDictionary(
                              Function(x) x.KontakUID,
                              Function(x) x
                          )

            ' set the DB entities based on the changes
            Dim cw As Lorvator.DataModels.HumanResources.AnsprechpartnerKontakte = Nothing
            For Each w In _changedWays

                ' A changed way with no matching row, such as one that was never inserted, is
                ' skipped without error.
                If cwGroup.TryGetValue(w.ContactWayUID, cw) Then

                    With cw
                        .AnsprechpartnerUID = w.ContactUID
                        .GültigAb = w.ValidFrom
                        .GültigBis = w.ValidTo
                        .Info = w.Info
                        .Kontakt = w.ContactAddress
                        .KontakUID = w.ContactWayUID
                        .Notiz = w.Note
                        .SortId = w.SortId
                        .StatusUID = w.StateUID
                        .Typ = w.Type
                    End With

                End If

            Next

        End Sub

        ''' <summary>
        ''' The rows are loaded before removal because RemoveRange works on tracked entities; IDs
        ''' with no row are simply ignored.
        ''' </summary>
        Private Sub SaveDeletedWays(context As Entities)

            ' get DB entities
            context.AnsprechpartnerKontakteSet.RemoveRange(
                       (From x In context.AnsprechpartnerKontakteSet
                        Where _deletedWays.Contains(x.KontakUID)).ToList
                    )

        End Sub

        ''' <summary>
        ''' Maps each new way to a fresh entity with the same fields as SaveChangedWays; the
        ''' projection is lazy and is enumerated by AddRange.
        ''' </summary>
        Private Sub SaveNewWays(context As Entities)

            ' get new service ways
            Dim newWays = _newWays.Select(
                Function(x) New Lorvator.DataModels.HumanResources.AnsprechpartnerKontakte With {
                    .AnsprechpartnerUID = x.ContactUID,
                    .GültigAb = x.ValidFrom,
                    .GültigBis = x.ValidTo,
                    .Info = x.Info,
                    .Kontakt = x.ContactAddress,
                    .KontakUID = x.ContactWayUID,
                    .Notiz = x.Note,
                    .SortId = x.SortId,
                    .StatusUID = x.StateUID,
                    .Typ = x.Type
                }
            )

            ' add service ways
            context.AnsprechpartnerKontakteSet.AddRange(newWays)

        End Sub

#End Region

#End Region

    End Class
End Namespace
