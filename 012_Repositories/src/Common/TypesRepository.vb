' Reads type records of one category from an Entities context and queues additions, edits and soft
' deletions in memory until they are written. Add, MarkAsChanged and Delete fill three pending
' sets: Delete drops a still-unsaved new type instead of recording its id, and MarkAsChanged
' ignores types pending as new. Each read opens its own read-only context and materializes the
' result before disposing it. The parameterless SaveChanges opens a context, applies the queue,
' saves and clears it, while the IDataComponent overload only applies the queue to a caller's
' context. GetTypeData is a shared lookup that needs no instance state.
Imports DynamicInterfaceProxy
Imports Models
Imports Models.Common
Imports Lorvator.DataModels.HumanResources
Namespace Common
    <RepositoryComponent>
    Public Class TypesRepository
        Implements ITypesRepository, IDataComponent

        ''' <summary>
        ''' Invoked once per read or save; every context it returns is disposed by the surrounding
        ''' Using block.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        Private _changedTypes As New HashSet(Of Type)
        ''' <summary>
        ''' Holds ids rather than objects, so deleting the same stored type twice records it once.
        ''' </summary>
        Private _deletedTypes As New HashSet(Of Guid)
        Private _newTypes As New HashSet(Of Type)

        ''' <summary>
        ''' A null factory fails here rather than at the first read or save.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory

        End Sub

        ''' <summary>
        ''' Null is ignored; the type is inserted with its values as they are at save time.
        ''' </summary>
        Public Sub Add(type As Type) Implements ITypesRepository.Add
            If type IsNot Nothing Then
                _newTypes.Add(type)
            End If
        End Sub

        ''' <summary>
        ''' An unsaved new type is simply dropped from the queue, so nothing reaches the database; a
        ''' stored type's id is queued for soft deletion. Either way any pending edit for it is
        ''' discarded, and an id already queued for deletion is skipped.
        ''' </summary>
        Public Sub Delete(type As Type) Implements ITypesRepository.Delete
            If type IsNot Nothing AndAlso Not _deletedTypes.Contains(type.TypeUID) Then
                If _newTypes.Contains(type) Then
                    _newTypes.Remove(type)
                Else
                    _deletedTypes.Add(type.TypeUID)
                End If
                _changedTypes.Remove(type)
            End If

        End Sub

        ''' <summary>
        ''' A type still pending as new needs no separate update, because its insert reads the
        ''' current property values.
        ''' </summary>
        Public Sub MarkAsChanged(type As Type) Implements ITypesRepository.MarkAsChanged
            If type IsNot Nothing AndAlso Not _newTypes.Contains(type) Then _changedTypes.Add(type)
        End Sub

        ''' <summary>
        ''' Returns types of the given category, leaving out soft-deleted ones unless getDeleted is
        ''' set and any id in exclude. ToList runs the query before the context is disposed.
        ''' </summary>
        Public Function GetTypes(type As HumanResourcesEnums.TypTypen, Optional getDeleted As Boolean = False, Optional exclude As IEnumerable(Of Guid) = Nothing) As IEnumerable(Of Type) Implements ITypesRepository.GetTypes
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                ' A null exclude becomes an empty array so the Contains filter still works.
                exclude = If(exclude, New Guid() {})

                Return (From x In context.TypenSet
                        Where x.Typ = type AndAlso (getDeleted OrElse Not x.Storno) AndAlso Not exclude.Contains(x.TypUID)
                        Select New Type With {
                           .Color = x.Farbe,
                           .Icon = x.Symbole.SymbolKlein,
                           .Name = x.Bezeichnung,
                           .Note = x.Notiz,
                           .Shortname = x.Kürzel,
                           .SortId = x.SortId,
                           .SymbolUID = x.SymbolUID,
                           .pk = x.Typ,
                           .TypeUID = x.TypUID
                        }).ToList()
            End Using
        End Function

        ''' <summary>
        ''' Picks the non-deleted type of the category with the lowest SortId, e.g. SortIds 3, 1 and
        ''' 2 yield the one with 1; Nothing if the category has none.
        ''' </summary>
        Public Function GetDefaultType(type As HumanResourcesEnums.TypTypen) As Type Implements ITypesRepository.GetDefaultType
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                Return (From x In context.TypenSet
                        Where x.Typ = type AndAlso Not x.Storno
                        Order By x.SortId
                        Select New Type With {
                           .Color = x.Farbe,
                           .Icon = x.Symbole.SymbolKlein,
                           .Name = x.Bezeichnung,
                           .Note = x.Notiz,
                           .Shortname = x.Kürzel,
                           .SortId = x.SortId,
                           .SymbolUID = x.SymbolUID,
                           .pk = x.Typ,
                           .TypeUID = x.TypUID
                        }).FirstOrDefault()
            End Using
        End Function

        ''' <summary>
        ''' No category or soft-delete filter applies here, so soft-deleted types are returned too.
        ''' </summary>
        Public Function GetTypes(ids As IEnumerable(Of Guid)) As IEnumerable(Of Type) Implements ITypesRepository.GetTypes
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                Return (From x In context.TypenSet
                        Where ids.Contains(x.TypUID)
                        Select New Type With {
                           .Color = x.Farbe,
                           .Icon = x.Symbole.SymbolKlein,
                           .Name = x.Bezeichnung,
                           .Note = x.Notiz,
                           .Shortname = x.Kürzel,
                           .SortId = x.SortId,
                           .SymbolUID = x.SymbolUID,
                           .pk = x.Typ,
                           .TypeUID = x.TypUID
                        }).ToList()
            End Using
        End Function

        ''' <summary>
        ''' Discards pending work without touching the database.
        ''' </summary>
        Public Sub ClearChanges() Implements ITypesRepository.ClearChanges, IRepository.ClearChanges
            _changedTypes.Clear()
            _deletedTypes.Clear()
            _newTypes.Clear()
        End Sub

        Public Sub SaveChanges() Implements ITypesRepository.SaveChanges, IRepository.SaveChanges
            ' With nothing queued, no context is created.
            If _changedTypes.Count <> 0 OrElse _deletedTypes.Count <> 0 OrElse _newTypes.Count <> 0 Then
                Using context = _contextFactory.Invoke()
                    ' An explicitly opened connection stays open until the context is disposed, so
                    ' the lookup queries and the final save share one connection.
                    context.Database.Connection.Open()
                    SaveChanges(context)
                    context.SaveChanges()
                    ' Clearing follows a successful save; if context.SaveChanges throws, the queue
                    ' is kept.
                    ClearChanges()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Used when several components share one context; neither saving nor clearing the queue
        ''' happens here.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Only stages updates, soft deletions and inserts on the context; the caller must call
        ''' context.SaveChanges.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedTypes.Count > 0 Then SaveChangedTypes(context)
            If _deletedTypes.Count > 0 Then SaveDeletedTypes(context)
            If _newTypes.Count > 0 Then SaveNewTypes(context)
        End Sub

        Private Sub SaveChangedTypes(context As Entities)
            Dim ids = _changedTypes.Select(Function(x) x.TypeUID)
            ' Loads all rows for the changed ids in one query, keyed by id for the loop below.
            Dim dict = (From x In context.TypenSet
                        Where ids.Contains(x.TypUID)
                        Select x).ToDictionary(Function(x) x.TypUID, Function(x) x)

            Dim rec As Typen = Nothing
            For Each type In _changedTypes
                ' Types whose row is missing are skipped silently; category and id are never
                ' updated.
                If dict.TryGetValue(type.TypeUID, rec) Then
                    rec.Bezeichnung = type.Name
                    rec.Farbe = type.Color
                    rec.Kürzel = type.Shortname
                    rec.Notiz = type.Note
                    rec.SortId = type.SortId
                    rec.SymbolUID = type.SymbolUID
                End If
            Next
        End Sub

        ''' <summary>
        ''' Soft delete: the Storno flag hides the row from GetDefaultType and from GetTypes unless
        ''' getDeleted is set.
        ''' </summary>
        Private Sub SaveDeletedTypes(context As Entities)
            Dim types = (From x In context.TypenSet
                         Where _deletedTypes.Contains(x.TypUID)
                         Select x).ToList()
            For Each rec In types
                rec.Storno = True
            Next
        End Sub

        Private Sub SaveNewTypes(context As Entities)
            ' Category comes from pk and the id from TypeUID; the projection is deferred and runs
            ' when AddRange enumerates it.
            Dim newTypes = From type In _newTypes
                           Select New Typen With {
                               .Bezeichnung = type.Name,
                               .Farbe = type.Color,
                               .Kürzel = type.Shortname,
                               .Notiz = type.Note,
                               .SortId = type.SortId,
                               .SymbolUID = type.SymbolUID,
                               .Typ = type.pk,
                               .TypUID = type.TypeUID
                           }
            context.TypenSet.AddRange(newTypes)
        End Sub

        ''' <summary>
        ''' Uses the caller's context; requested ids with no row are simply absent from the
        ''' dictionary.
        ''' </summary>
        Public Shared Function GetTypeData(context As Entities, typeIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, TypeData)
            ' A type without SymbolUID gets no symbol, so its Icon stays Nothing.
            Dim query = From typ In context.TypenSet
                        Let symbol = If(typ.SymbolUID Is Nothing, Nothing, context.SymboleSet.FirstOrDefault(Function(s) s.SymbolUID = typ.SymbolUID.Value))
                        Where typeIds.Contains(typ.TypUID)
                        Select New TypeData With {
                            .Color = typ.Farbe,
                            .Icon = If(symbol Is Nothing, Nothing, symbol.SymbolKlein),
                            .Id = typ.TypUID,
                            .Name = typ.Bezeichnung,
                            .Shortname = typ.Kürzel,
                            .SortId = typ.SortId
                        }
            Return query.ToDictionary(Function(k) k.Id, Function(v) v)

        End Function

        ''' <summary>
        ''' Lightweight projection returned by GetTypeData, keyed by Id.
        ''' </summary>
        Public Class TypeData
            Public Property Id As Guid
            Public Property Name As String
            Public Property Shortname As String
            Public Property Color As Integer
            Public Property SortId As Integer
            Public Property Icon As Byte()
        End Class

    End Class


End Namespace
