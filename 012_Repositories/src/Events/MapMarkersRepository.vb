' Keeps pending additions, edits and deletions of map markers in memory and merges them into what
' is read from the MapMarkerSet table. GetEventMarkers queries the stored rows, drops any whose Id
' has a pending edit or deletion, then appends the pending edited and new markers that pass the
' same location and event test. SaveChanges writes the three pending sets into a context supplied
' by the caller but does not save that context and does not empty the sets. ClearChanges empties
' all three sets.
Imports Models.Events
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity
Imports System.Linq.Expressions

Namespace Events
    Public Class MapMarkersRepository
        Implements IEventMapMarkersRepository

        Private _contextFactorys As Func(Of Entities)
        ''' <summary>
        ''' Pending edits to stored markers, held as the marker objects so reads can return their
        ''' current in-memory values.
        ''' </summary>
        Private _changed As HashSet(Of LocationAssignmentMapMarker) = New HashSet(Of LocationAssignmentMapMarker)
        ''' <summary>
        ''' Only Ids are kept for deletions, because removal needs nothing else; markers that were
        ''' only pending additions never land here.
        ''' </summary>
        Private _deleted As HashSet(Of Guid) = New HashSet(Of Guid)
        ''' <summary>
        ''' Markers not yet stored; deleting one of these just drops it from this set, so no
        ''' database delete is issued for it.
        ''' </summary>
        Private _new As HashSet(Of LocationAssignmentMapMarker) = New HashSet(Of LocationAssignmentMapMarker)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactorys = contextFactory
        End Sub

        Public Sub Add(marker As LocationAssignmentMapMarker) Implements IEventMapMarkersRepository.Add
            If marker IsNot Nothing Then _new.Add(marker)
        End Sub

        Public Sub Delete(marker As LocationAssignmentMapMarker) Implements IEventMapMarkersRepository.Delete
            ' The Contains check makes a second Delete of the same marker do nothing.
            If marker IsNot Nothing AndAlso Not _deleted.Contains(marker.Id) Then
                If _new.Contains(marker) Then
                    _new.Remove(marker)
                Else
                    _deleted.Add(marker.Id)
                End If
                ' Dropping the marker from the pending edits stops SaveChanged from writing it
                ' back and stops GetEventMarkers from returning it again.
                _changed.Remove(marker)
            End If
        End Sub

        Public Sub MarkAsChanged(marker As LocationAssignmentMapMarker) Implements IEventMapMarkersRepository.MarkAsChanged
            ' Pending new markers are skipped because SaveNew writes their current values anyway.
            ' Deleted markers are skipped so they stay out of the pending edits.
            If marker IsNot Nothing AndAlso Not _new.Contains(marker) AndAlso Not _deleted.Contains(marker.Id) Then
                _changed.Add(marker)
            End If
        End Sub

        Public Function GetEventMarkers(eventId As Guid, locations As IEnumerable(Of Guid)) As IList(Of LocationAssignmentMapMarker) Implements IEventMapMarkersRepository.GetEventMarkers
            ' With no locations the result is empty and no query runs.
            If locations Is Nothing OrElse locations.Count = 0 Then Return {}

            ' A marker matches when its location is in the list and it either has no event or
            ' belongs to this event; with eventId A, a row with no EventUID is included and a row
            ' with EventUID B is not.
            Dim query As Expression(Of Func(Of MapMarker, [Boolean])) = Function(x) locations.Contains(x.LocationUID) AndAlso (x.EventUID Is Nothing OrElse x.EventUID.Value = eventId)

            Dim markers = GetMarkers(query)

            ' Example: stored rows 1, 2 and 3, an edit pending on 2 and a deletion pending on 3;
            ' rows 2 and 3 are removed here, and edit 2 is appended below only if its edited
            ' location and event still pass the filter.
            Dim excludedIds = New HashSet(Of Guid)(_changed.Select(Function(x) x.Id).Union(_deleted))
            markers.RemoveAll(Function(x) excludedIds.Contains(x.Id))

            ' The same test as the query, applied in memory so pending markers follow the rule the
            ' stored rows did.
            Dim filter As Func(Of LocationAssignmentMapMarker, [Boolean]) = Function(x) locations.Contains(x.LocationId) AndAlso (Not x.EventId.HasValue OrElse x.EventId.Value = eventId)

            markers.AddRange(_changed.Where(filter))
            markers.AddRange(_new.Where(filter))

            Return markers
        End Function

        ''' <summary>
        ''' Same merge as the overload above, but reads through the caller's context, which this
        ''' method neither opens nor disposes.
        ''' </summary>
        Public Function GetEventMarkers(context As Entities, eventId As Guid, locations As IEnumerable(Of Guid)) As IList(Of LocationAssignmentMapMarker)
            If locations Is Nothing OrElse locations.Count = 0 Then Return {}

            Dim query As Expression(Of Func(Of MapMarker, [Boolean])) = Function(x) locations.Contains(x.LocationUID) AndAlso (x.EventUID Is Nothing OrElse x.EventUID.Value = eventId)

            Dim markers = GetMarkers(context, query)

            Dim excludedIds = New HashSet(Of Guid)(_changed.Select(Function(x) x.Id).Union(_deleted))
            markers.RemoveAll(Function(x) excludedIds.Contains(x.Id))

            Dim filter As Func(Of LocationAssignmentMapMarker, [Boolean]) = Function(x) locations.Contains(x.LocationId) AndAlso (Not x.EventId.HasValue OrElse x.EventId.Value = eventId)

            markers.AddRange(_changed.Where(filter))
            markers.AddRange(_new.Where(filter))

            Return markers
        End Function

        Private Function GetMarkers(query As Expression(Of Func(Of MapMarker, Boolean))) As List(Of LocationAssignmentMapMarker)
            Using context = _contextFactorys()
                ' Opening the connection explicitly keeps it open for the life of the context
                ' instead of per query.
                context.Database.Connection.Open()
                context.SetAsReadOnly()

                Return GetMarkers(context, query)
            End Using
        End Function

        Private Shared Function GetMarkers(context As Entities, query As Expression(Of Func(Of MapMarker, Boolean))) As List(Of LocationAssignmentMapMarker)
            ' The projection runs inside the query, and TypeIcon is read through the marker's
            ' Typen and Symbole navigation properties.
            Return (From mark In context.MapMarkerSet.Where(query) Select New LocationAssignmentMapMarker With {.EventId = mark.EventUID,
                                                                                                                       .Id = mark.MarkerUID,
                                                                                                                       .Latitude = mark.Latitude,
                                                                                                                       .LocationId = mark.LocationUID,
                                                                                                                       .Longitude = mark.Longitude,
                                                                                                                       .Name = mark.Bezeichnung,
                                                                                                                       .Note = mark.Notiz,
                                                                                                                       .TypeIcon = mark.Typen.Symbole.SymbolKlein,
                                                                                                                       .TypeId = mark.TypUID}).ToList
        End Function

        Public Sub ClearChanges() Implements IEventMapMarkersRepository.ClearChanges
            _changed.Clear()
            _deleted.Clear()
            _new.Clear()
        End Sub

        ''' <summary>
        ''' Edits are applied first, then deletions, then additions; the sets are left intact, so
        ''' ClearChanges is needed to keep them from being applied a second time.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changed.Count > 0 Then SaveChanged(context, _changed)
            If _deleted.Count > 0 Then SaveDeleted(context, _deleted)
            If _new.Count > 0 Then SaveNew(context, _new)
        End Sub

        Private Shared Sub SaveChanged(context As Entities, changed As IEnumerable(Of LocationAssignmentMapMarker))
            Dim changedIds = changed.Select(Function(x) x.Id)
            ' All edited rows are loaded in one query and keyed by MarkerUID.
            Dim markersDict = context.MapMarkerSet.Where(Function(mark) changedIds.Contains(mark.MarkerUID)).ToDictionary(Function(x) x.MarkerUID, Function(x) x)
            Dim marker As MapMarker = Nothing

            For Each change In changed
                ' An edit whose row is no longer in the table is skipped without error.
                If markersDict.TryGetValue(change.Id, marker) Then
                    marker.Bezeichnung = change.Name
                    marker.EventUID = change.EventId
                    marker.Latitude = change.Latitude
                    marker.LocationUID = change.LocationId
                    marker.Longitude = change.Longitude
                    marker.Notiz = change.Note
                    marker.TypUID = change.TypeId
                End If
            Next
        End Sub

        Private Shared Sub SaveDeleted(context As Entities, deleted As IEnumerable(Of Guid))
            ' Matching rows are loaded first and then removed; Ids with no stored row are ignored.
            context.MapMarkerSet.RemoveRange(context.MapMarkerSet.Where(Function(x) deleted.Contains(x.MarkerUID)).ToList)
        End Sub

        Private Shared Sub SaveNew(context As Entities, newMarkers As IEnumerable(Of LocationAssignmentMapMarker))
            ' The Select is lazy and is only run when AddRange enumerates it; MarkerUID comes from
            ' the in-memory Id, so the stored row keeps the key the caller already holds.
            Dim markers = newMarkers.Select(Function(mark) New MapMarker With {.Bezeichnung = mark.Name,
                                                                                 .EventUID = mark.EventId,
                                                                                 .Latitude = mark.Latitude,
                                                                                 .LocationUID = mark.LocationId,
                                                                                 .Longitude = mark.Longitude,
                                                                                 .MarkerUID = mark.Id,
                                                                                 .Notiz = mark.Note,
                                                                                 .TypUID = mark.TypeId})


            context.MapMarkerSet.AddRange(markers)
        End Sub
    End Class
End Namespace
