' Keeps pending sticker additions, edits and deletions in memory and merges them with the stored
' sticker rows whenever stickers are read. Each read or save obtains a fresh Entities context from
' the factory and disposes it afterwards. Add, MarkAsChanged and Delete only fill three pending
' sets. SaveChanges turns those sets into inserts, updates and removals, commits them, and then
' empties the sets.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Common
Imports Sticker = Models.Common.Sticker

Namespace Common

    Public Class StickersRepository
        Implements IStickersRepository

#Region "Fields"

        ''' <summary>
        ''' Stickers whose edited values should overwrite their stored row on save; entries that are
        ''' also pending as new are never put here.
        ''' </summary>
        Dim _changedStickers As New HashSet(Of Sticker)
        Dim _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Only UIDs are kept for deletions, because a removal needs just the key to find the
        ''' stored row.
        ''' </summary>
        Dim _deletedStickers As New HashSet(Of Guid)
        Dim _newStickers As New HashSet(Of Sticker)

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The factory is invoked once per read or save, so no context outlives a single operation.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If (contextFactory Is Nothing) Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contextFactory = contextFactory
        End Sub

#End Region

#Region "Methods"

        Public Sub Add(sticker As Sticker) Implements IStickersRepository.Add
            If sticker Is Nothing Then
                Exit Sub
            End If

            If Not _newStickers.Contains(sticker) Then
                _newStickers.Add(sticker)
            End If
        End Sub

        ''' <summary>
        ''' A sticker still pending as new is simply dropped without recording a deletion, since it
        ''' was never stored. Any pending edit is discarded in both cases.
        ''' </summary>
        Public Sub Delete(sticker As Sticker) Implements IStickersRepository.Delete
            If (sticker Is Nothing) Then
                Exit Sub
            End If

            If _newStickers.Contains(sticker) Then
                _newStickers.Remove(sticker)
            Else
                _deletedStickers.Add(sticker.StickerUID)
            End If

            _changedStickers.Remove(sticker)
        End Sub

        Public Sub MarkAsChanged(sticker As Sticker) Implements IStickersRepository.MarkAsChanged
            If sticker Is Nothing Then
                Exit Sub
            End If

            ' A new sticker is inserted with whatever values it holds at save time, so it needs no
            ' separate update tracking.
            If _newStickers.Contains(sticker) Then
                Exit Sub
            End If

            If _changedStickers.Contains(sticker) Then
                Exit Sub
            End If

            _changedStickers.Add(sticker)
        End Sub

        Public Function GetAll() As IEnumerable(Of Sticker) Implements IStickersRepository.GetAll
            Using context = _contextFactory.Invoke
                ' Stored rows with these UIDs are left out of the result, so the in-memory version
                ' of a changed sticker replaces its stored one and deleted stickers disappear.
                Dim deletedOrChangedUIDs = _changedStickers.Select(Function(x) x.StickerUID).Union(_deletedStickers)

                Dim query = GetStickers(context)
                Dim stickers = query.Where(Function(x) Not deletedOrChangedUIDs.Contains(x.StickerUID)).ToList
                ' Pending changed and new stickers are appended, minus any whose UID is pending
                ' deletion.
                stickers.AddRange(_changedStickers.Union(_newStickers).Where(Function(x) Not _deletedStickers.Contains(x.StickerUID)))
                Return stickers
            End Using
        End Function

        Public Function GetValidStickers() As IEnumerable(Of Sticker) Implements IStickersRepository.GetValidStickers
            Using context = _contextFactory.Invoke
                Dim deletedOrChagedUIDs = _changedStickers.Select(Function(x) x.StickerUID).Union(_deletedStickers)
                ' Validity is compared against today's date at midnight. For example, a sticker
                ' with ValidTo yesterday or ValidFrom tomorrow is excluded, while a missing bound
                ' counts as open-ended.
                Dim minDate = DateTime.Now.Date

                Dim stickers = GetStickers(context).Where(Function(sticker) Not deletedOrChagedUIDs.Contains(sticker.StickerUID) _
                AndAlso (sticker.ValidFrom Is Nothing OrElse sticker.ValidFrom <= minDate) _
                AndAlso (sticker.ValidTo Is Nothing OrElse sticker.ValidTo >= minDate)).ToList
                ' The same date filter is applied to the in-memory stickers, so pending entries
                ' obey the same rules as stored ones.
                stickers.AddRange(_changedStickers.Union(_newStickers).Where(Function(sticker) Not _deletedStickers.Contains(sticker.StickerUID) _
                AndAlso (sticker.ValidFrom Is Nothing OrElse sticker.ValidFrom <= minDate) _
                AndAlso (sticker.ValidTo Is Nothing OrElse sticker.ValidTo >= minDate)))
                Return stickers
            End Using
        End Function

        Private Function GetStickers(context As Entities) As IQueryable(Of Sticker)
            ' Projects each stored row into a model Sticker, taking the small symbol icon from the
            ' related symbol row. The query stays composable so callers can filter it before it
            ' runs.
            Return context.StickerSet.Select(Function(st) New Sticker With {
                .Color = st.Farbe,
                .Name = st.Bezeichnung,
                .Shortname = st.Kürzel,
                .SortId = st.SortId,
                .StickerUID = st.StickerUID,
                .SymbolIcon = st.Symbole.SymbolKlein,
                .SymbolUID = st.SymbolUID,
                .Type = CType(st.Antworttyp, Stickertypen),
                .ValidFrom = st.GültigVon,
                .ValidTo = st.GültigBis,
                .Value = st.Wert})
        End Function

        Public Sub ClearChanges() Implements IStickersRepository.ClearChanges
            _changedStickers.Clear()
            _deletedStickers.Clear()
            _newStickers.Clear()
        End Sub

        Public Sub SaveChanges() Implements IStickersRepository.SaveChanges
            ' Returning early when nothing is pending avoids creating a context and opening a
            ' connection for no reason.
            If (_changedStickers.Count = 0 AndAlso _deletedStickers.Count = 0 AndAlso _newStickers.Count = 0) Then
                Exit Sub
            End If

            Using context = _contextFactory.Invoke
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' The pending sets are cleared only after the commit returns. If
                ' context.SaveChanges throws, everything stays pending and the save can be
                ' retried.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Applies the pending work to a caller-supplied context without committing or clearing, so
        ''' it can join a larger unit of work.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedStickers.Count > 0 Then
                SaveChangedStickers(context)
            End If

            If _deletedStickers.Count > 0 Then
                SaveDeletedStickers(context)
            End If

            If _newStickers.Count > 0 Then
                SaveNewStickers(context)
            End If
        End Sub

        Private Sub SaveChangedStickers(context As Entities)
            Dim changedUIDs = _changedStickers.Select(Function(x) x.StickerUID)

            ' Loads every matching stored row in one query and keys it by UID for the lookup in
            ' the loop.
            Dim dbStickers = context.StickerSet.
                Where(Function(x) changedUIDs.Contains(x.StickerUID)).
                ToDictionary(Function(x) x.StickerUID, Function(x) x)

            Dim s As Lorvator.DataModels.HumanResources.Sticker = Nothing

            For Each c In _changedStickers
                ' A changed sticker whose row no longer exists is skipped without an error.
                If Not dbStickers.TryGetValue(c.StickerUID, s) Then
                    Continue For
                End If

                s.Antworttyp = c.Type
                s.Bezeichnung = c.Name
                s.Farbe = c.Color
                s.GültigBis = c.ValidTo
                s.GültigVon = c.ValidFrom
                s.Kürzel = c.Shortname
                s.SortId = c.SortId
                s.StickerUID = c.StickerUID
                s.SymbolUID = c.SymbolUID
                s.Wert = c.Value
            Next
        End Sub

        Private Sub SaveDeletedStickers(context As Entities)
            Dim dbStickers = context.StickerSet.
                Where(Function(x) _deletedStickers.Contains(x.StickerUID)).
                ToList

            ' The rows are loaded first because RemoveRange needs tracked entities to mark them
            ' for deletion.
            context.StickerSet.RemoveRange(dbStickers)
        End Sub

        Private Sub SaveNewStickers(context As Entities)
            ' The projection is lazy and is enumerated when AddRange marks each new entity for
            ' insertion.
            Dim dbStickers = _newStickers.Select(Function(x) New Lorvator.DataModels.HumanResources.Sticker With {
                .Antworttyp = x.Type,
                .Bezeichnung = x.Name,
                .Farbe = x.Color,
                .GültigBis = x.ValidTo,
                .GültigVon = x.ValidFrom,
                .Kürzel = x.Shortname,
                .SortId = x.SortId,
                .StickerUID = x.StickerUID,
                .SymbolUID = x.SymbolUID,
                .Wert = x.Value})

            context.StickerSet.AddRange(dbStickers)
        End Sub

#End Region

    End Class

End Namespace
