' Keeps a repository of state rows that reads from the database and buffers edits in memory until
' they are saved. Reads go through a private query helper that projects entity rows into State
' objects. The public GetStates overloads then merge in pending local changes, additions and
' deletions so callers see unsaved edits. Add, Delete and MarkAsChanged only record work in three
' sets. SaveChanges writes that work to a context in the order update, soft delete, insert, and
' clears the sets only after the context commits.
Imports Models
Imports Models.Common

Namespace Common

    ''' <summary>
    ''' Data Component for accessing the statuswerte database table
    ''' </summary>
    <RepositoryComponent>
    Public Class StatesRepository : Implements IStatesRepository, IDataComponent

#Region "Fields"

        ''' <summary>
        ''' Factory method for the database context
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

        ''' <summary>
        ''' Pending work, kept separately: edited existing states, UIDs of existing states to
        ''' cancel, and states not yet in the database. Delete and MarkAsChanged keep a state out of
        ''' more than one of these sets where they can.
        ''' </summary>
        Private _changedStates As New HashSet(Of State)
        Private _deletedStates As New HashSet(Of Guid)
        Private _newStates As New HashSet(Of State)

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new component.
        ''' </summary>
        ''' <param name="contextFactory">Factory for an DB context</param>
        ''' <exception cref="ArgumentNullException"><paramref name="contextFactory"/> is <c>Nothing</c>.</exception>
        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            ' The factory is invoked once per operation, and each context it creates is disposed
            ' when that operation ends.
            _contextFactory = contextFactory

        End Sub

#End Region

#Region "Select"

        ''' <summary>
        ''' Returns the database states of the given type and overlays pending edits, so unsaved
        ''' changes appear in the result.
        ''' </summary>
        Public Function GetStates(type As HumanResourcesEnums.StatuswerteTypen, getDeleted As Boolean) As IEnumerable(Of State) Implements IStatesRepository.GetStates

            Dim localStates As IEnumerable(Of State)

            Dim states = GetStates(Function(x) x.Typ = CInt(type) AndAlso (getDeleted OrElse Not x.Storno))

            ' Drops database rows that have a pending edited object, which is re-added below, and
            ' rows queued for cancellation unless deleted rows were requested. Example: the
            ' database returns A, B and C, B is in the changed set and C's UID is queued for
            ' deletion, and getDeleted is False; only A remains here.
            states.RemoveAll(Function(s) _changedStates.Any(Function(c) c.StateUID = s.StateUID) OrElse (Not getDeleted AndAlso _deletedStates.Contains(s.StateUID)))

            ' Pending edited and new states of the same type are appended after the sorted
            ' database rows. They are not re-sorted, so local entries always come last.
            localStates =
                From x In _changedStates.Union(_newStates)
                Where x.Type = type AndAlso (getDeleted OrElse Not _deletedStates.Contains(x.StateUID))

            states.AddRange(localStates)

            Return states

        End Function

        ''' <summary>
        ''' Same merge as the overload above, further restricted to states whose internal value
        ''' equals internalState, both in the database query and in the local sets.
        ''' </summary>
        Public Function GetStates(type As HumanResourcesEnums.StatuswerteTypen, internalState As Integer, getDeleted As Boolean) As IEnumerable(Of State) Implements IStatesRepository.GetStates

            Dim localStates As IEnumerable(Of State)

            Dim states = GetStates(Function(x) x.Typ = CInt(type) AndAlso (getDeleted OrElse Not x.Storno) AndAlso x.InternerWert = internalState)

            states.RemoveAll(Function(s) _changedStates.Any(Function(c) c.StateUID = s.StateUID) OrElse (Not getDeleted AndAlso _deletedStates.Contains(s.StateUID)))

            localStates =
                From x In _changedStates.Union(_newStates)
                Where x.Type = type AndAlso (getDeleted OrElse Not _deletedStates.Contains(x.StateUID)) AndAlso x.InternalValue = internalState

            states.AddRange(localStates)

            Return states

        End Function

        ''' <summary>
        ''' Looks first in the new set, then in the changed set, then in the database. The database
        ''' lookup has no Storno filter and does not consult the deleted set, so a cancelled or
        ''' pending-deleted state is still returned.
        ''' </summary>
        Public Function GetState(Id As Guid) As State Implements IStatesRepository.GetState

            GetState = (From x In _newStates Where x.StateUID = Id).FirstOrDefault
            If GetState Is Nothing Then
                GetState = (From x In _changedStates Where x.StateUID = Id).FirstOrDefault
            End If

            If GetState Is Nothing Then
                GetState =
                    GetStates(Function(x) x.StatusUID = Id) _
                    .FirstOrDefault
            End If

        End Function

        ''' <summary>
        ''' Runs the given filter against the state table and projects each row into a State ordered
        ''' by SortId, then name. A null hotkey code becomes 0, and the icon comes from the related
        ''' symbol's small image. The list is materialized before the context is disposed, so the
        ''' results stay usable after the call.
        ''' </summary>
        Private Function GetStates(query As Expressions.Expression(Of Func(Of Lorvator.DataModels.HumanResources.Statuswerte, Boolean))) As List(Of State)

            Using context = _contextFactory()
                GetStates = (
                    From x In context.StatuswerteSet.Where(query)
                    Select x, icon = x.Symbole.SymbolKlein
                    Order By x.SortId, x.Bezeichnung
                    Select New State With {
                        .Color = x.Farbe,
                        .Hotkey = If(x.HotkeyCode, 0),
                        .HotkeyModifiers = CType(x.HotkeyModifiers, HumanResourcesEnums.StatusHotkeyModifiers),
                        .Icon = icon,
                        .InternalValue = x.InternerWert,
                        .IsSetAsDefault = x.IstStandard,
                        .Name = x.Bezeichnung,
                        .Note = x.Hinweis,
                        .ShortName = x.Kürzel,
                        .SortId = x.SortId,
                        .StateUID = x.StatusUID,
                        .SymbolUID = x.SymbolUID,
                        .Type = CType(x.Typ, HumanResourcesEnums.StatuswerteTypen)
                    }
                ).ToList()

            End Using

        End Function

        ''' <summary>
        ''' Picks the first non-cancelled row of the type that is flagged as default, in SortId and
        ''' name order. This query reads only the database and ignores pending local edits.
        ''' </summary>
        Public Function GetDefaultState(type As HumanResourcesEnums.StatuswerteTypen) As State Implements IStatesRepository.GetDefaultState

            Using context = _contextFactory()

                GetDefaultState = (
                    From x In context.StatuswerteSet
                    Select x, icon = x.Symbole.SymbolKlein
                    Order By x.SortId, x.Bezeichnung
                    Where x.IstStandard AndAlso x.Typ = CInt(type) AndAlso Not x.Storno
                    Select New State With {
                        .Color = x.Farbe,
                        .Hotkey = If(x.HotkeyCode, 0),
                        .HotkeyModifiers = CType(x.HotkeyModifiers, HumanResourcesEnums.StatusHotkeyModifiers),
                        .Icon = icon,
                        .InternalValue = x.InternerWert,
                        .IsSetAsDefault = x.IstStandard,
                        .Name = x.Bezeichnung,
                        .Note = x.Hinweis,
                        .ShortName = x.Kürzel,
                        .SortId = x.SortId,
                        .StateUID = x.StatusUID,
                        .SymbolUID = x.SymbolUID,
                        .Type = CType(x.Typ, HumanResourcesEnums.StatuswerteTypen)
                    }
                ).FirstOrDefault

                ' With no flagged default, the first non-deleted state from the merged GetStates
                ' result is used instead. That result can be a pending local state if the database
                ' has none of this type. The fallback opens its own context while this one is
                ' still open.
                If GetDefaultState Is Nothing Then

                    GetDefaultState =
                        GetStates(type, False) _
                        .FirstOrDefault

                End If

            End Using

        End Function

#End Region

#Region "Update"

        Public Sub Add(state As State) Implements IStatesRepository.Add

            ' Nothing is ignored silently, and adding the same object twice has no effect because
            ' the set holds it once.
            If state Is Nothing Then Exit Sub

            _newStates.Add(state)

        End Sub

        Public Sub Delete(state As State) Implements IStatesRepository.Delete

            If state Is Nothing OrElse _deletedStates.Contains(state.StateUID) Then Exit Sub

            ' A state that was only added locally has never been written, so dropping it from the
            ' new set is enough. Existing states are queued by UID for a soft delete.
            If _newStates.Contains(state) Then

                _newStates.Remove(state)

            Else

                _deletedStates.Add(state.StateUID)

            End If

            ' Discards pending edits so that a deleted state is not also updated on save.
            _changedStates.Remove(state)

        End Sub

        Public Sub MarkAsChanged(state As State) Implements IStatesRepository.MarkAsChanged

            ' New states are skipped because the insert already writes their current values.
            If state Is Nothing OrElse _newStates.Contains(state) Then Exit Sub

            _changedStates.Add(state)

        End Sub

        Public Sub ClearChanges() Implements IStatesRepository.ClearChanges, IRepository.ClearChanges

            _changedStates.Clear()
            _deletedStates.Clear()
            _newStates.Clear()

        End Sub

        Public Sub SaveChanges() Implements IStatesRepository.SaveChanges, IRepository.SaveChanges

            ' Returns early when nothing is pending, so no context or connection is created.
            If _changedStates.Count = 0 AndAlso _deletedStates.Count = 0 AndAlso _newStates.Count = 0 Then Exit Sub

            Using context = _contextFactory()

                context.Database.Connection.Open()

                SaveChanges(context)

                ' The three save steps only stage entity changes, and this call commits them
                ' together.
                context.SaveChanges()

                ' Runs only if the commit did not throw. After a failure the pending sets stay
                ' intact and the save can be retried.
                ClearChanges()

            End Using

        End Sub

        ''' <summary>
        ''' Forwards to the entity-context overload for callers that commit several components on
        ''' one shared context.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges

            SaveChanges(context.EntitiesContext)

        End Sub

        ''' <summary>
        ''' Saves the state repositories changes to the specified database <paramref name="context"/>.
        ''' </summary>
        ''' <param name="context">Database context to save the changes to.</param>
        Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)

            ' Stages changes without committing or clearing the pending sets. A caller using this
            ' overload must call SaveChanges on the context and then ClearChanges itself.
            If _changedStates.Count > 0 Then SaveChangedStates(context)
            If _deletedStates.Count > 0 Then SaveDeletedStates(context)
            If _newStates.Count > 0 Then SaveNewStates(context)

        End Sub

        Private Sub SaveChangedStates(context As Lorvator.DataModels.HumanResources.Entities)

            Dim changedStates =
                From x In _changedStates
                Select x.StateUID

            ' Loads all affected rows in one query keyed by UID. Edited states whose row no longer
            ' exists are skipped without error.
            Dim dict = (
                From x In context.StatuswerteSet
                Where changedStates.Contains(x.StatusUID)
            ).ToDictionary(Function(x) x.StatusUID, Function(x) x)

            Dim state As Lorvator.DataModels.HumanResources.Statuswerte = Nothing
            For Each item In _changedStates

                If dict.TryGetValue(item.StateUID, state) Then

                    ' Each modifier flag is stored both as a boolean column and inside the
                    ' combined integer. Example: Alt Or Shift gives Alt True, Control False and
                    ' Shift True. The type and the Storno flag are not written, so an edit cannot
                    ' move a state to another type or restore it.
                    state.Alt = (item.HotkeyModifiers And HumanResourcesEnums.StatusHotkeyModifiers.Alt) = HumanResourcesEnums.StatusHotkeyModifiers.Alt
                    state.Bezeichnung = item.Name
                    state.Control = (item.HotkeyModifiers And HumanResourcesEnums.StatusHotkeyModifiers.Control) = HumanResourcesEnums.StatusHotkeyModifiers.Control
                    state.Farbe = item.Color
                    state.Hinweis = item.Note
                    state.HotkeyCode = item.Hotkey
                    state.HotkeyModifiers = CInt(item.HotkeyModifiers)
                    state.InternerWert = item.InternalValue
                    state.IstStandard = item.IsSetAsDefault
                    state.Kürzel = item.ShortName
                    state.Shift = (item.HotkeyModifiers And HumanResourcesEnums.StatusHotkeyModifiers.Shift) = HumanResourcesEnums.StatusHotkeyModifiers.Shift
                    state.SortId = item.SortId
                    state.SymbolUID = item.SymbolUID

                End If

            Next item

        End Sub

        ''' <summary>
        ''' Deletion is soft: matching rows are flagged Storno and stay in the table. Queries that
        ''' request deleted rows still return them.
        ''' </summary>
        Private Sub SaveDeletedStates(context As Lorvator.DataModels.HumanResources.Entities)

            With (
                From x In context.StatuswerteSet
                Where _deletedStates.Contains(x.StatusUID)
            ).ToList

                For i = 0 To .Count - 1
                    .Item(i).Storno = True
                Next i

            End With

        End Sub

        ''' <summary>
        ''' The projection is lazy and is enumerated by AddRange. The database key is taken from
        ''' StateUID, so the caller must assign it before calling Add.
        ''' </summary>
        Private Sub SaveNewStates(context As Lorvator.DataModels.HumanResources.Entities)

            Dim newStates =
                From state In _newStates
                Select New Lorvator.DataModels.HumanResources.Statuswerte With {
                    .Alt = (state.HotkeyModifiers And HumanResourcesEnums.StatusHotkeyModifiers.Alt) = HumanResourcesEnums.StatusHotkeyModifiers.Alt,
                    .Bezeichnung = state.Name,
                    .Control = (state.HotkeyModifiers And HumanResourcesEnums.StatusHotkeyModifiers.Control) = HumanResourcesEnums.StatusHotkeyModifiers.Control,
                    .Farbe = state.Color,
                    .Hinweis = state.Note,
                    .HotkeyCode = state.Hotkey,
                    .HotkeyModifiers = CInt(state.HotkeyModifiers),
                    .InternerWert = state.InternalValue,
                    .IstStandard = state.IsSetAsDefault,
                    .Kürzel = state.ShortName,
                    .Shift = (state.HotkeyModifiers And HumanResourcesEnums.StatusHotkeyModifiers.Shift) = HumanResourcesEnums.StatusHotkeyModifiers.Shift,
                    .SortId = state.SortId,
                    .StatusUID = state.StateUID,
                    .SymbolUID = state.SymbolUID,
                    .Typ = CInt(state.Type)
                }

            context.StatuswerteSet.AddRange(newStates)

        End Sub

#End Region

        ''' <summary>
        ''' This class defines the state data, which is returned by the corresponding methods.
        ''' </summary>
        Public Class StateData

            ''' <summary>
            ''' Gets or sets the state's id.
            ''' </summary>
            Public Property Id As Guid

            ''' <summary>
            ''' Gets or sets the state's name.
            ''' </summary>
            Public Property Name As String

            ''' <summary>
            ''' Gets or sets the state's shortname.
            ''' </summary>
            Public Property Shortname As String

            ''' <summary>
            ''' Gets or sets the state's color.
            ''' </summary>
            Public Property Color As Integer

            ''' <summary>
            ''' Gets or sets the state's sort order.
            ''' </summary>
            Public Property SortId As Integer

            ''' <summary>
            ''' Gets or sets the state's icon.
            ''' </summary>
            Public Property Icon As Byte()

        End Class

        ''' <summary>
        ''' Gets basic state values for the specified domain.
        ''' </summary>
        ''' <param name="context">DB context for accessing the states.</param>
        ''' <param name="stateIds">States' ids forming the domain to be used for returning data.</param>
        ''' <returns>A dictionary holding the state data. State's ids are being used as the key.</returns>
        Public Shared Function GetStateData(context As Lorvator.DataModels.HumanResources.Entities,
                                            stateIds As IEnumerable(Of Guid)
                                           ) As Dictionary(Of Guid, StateData)

            ' Works on a caller-supplied context rather than the factory. Requested IDs with no
            ' matching row are simply absent from the dictionary. A state without a SymbolUID, or
            ' whose symbol is not found, gets a Nothing icon. Cancelled rows are not filtered out.
            Return (
                From state In context.StatuswerteSet
                Select state, symbol = If(state.SymbolUID Is Nothing, Nothing, context.SymboleSet.FirstOrDefault(Function(s) s.SymbolUID = state.SymbolUID.Value))
                Where stateIds.Contains(state.StatusUID)
                Select New StateData With {
                    .Color = state.Farbe,
                    .Icon = If(symbol Is Nothing, Nothing, symbol.SymbolKlein),
                    .Id = state.StatusUID,
                    .Name = state.Bezeichnung,
                    .Shortname = state.Kürzel,
                    .SortId = state.SortId
                }
            ) _
            .ToDictionary(Function(k) k.Id, Function(v) v)

        End Function

    End Class

End Namespace
