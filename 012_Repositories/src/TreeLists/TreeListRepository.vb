' Keeps pending inserts, edits and deletions of tree lists in memory and writes them to the
' SimpleLists tables in one pass, with queries that load lists for an employment, its My Day view
' or a link target. Add, Delete and MarkAsChanged only move a list between three pending sets, and
' nothing reaches the database until a SaveChanges overload runs. The parameterless SaveChanges
' opens its own context, stages the sets, commits and clears them. The context overloads only
' stage changes, so a caller sharing a context commits them itself. Each read opens a fresh
' context and filters the mapped rows in memory.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.TreeLists
Imports ViewModels

Namespace TreeLists
    <RepositoryComponent>
    Partial Public Class TreeListRepository
        Implements ITreeListRepository, IDataComponent

#Region "Fields"

        ''' <summary>
        ''' Called once for every save or query, and each context it yields is disposed by the Using
        ''' block that requested it.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Lists waiting to be inserted, read only at save time, so edits made after Add are still
        ''' part of the insert.
        ''' </summary>
        Private ReadOnly _newLists As New HashSet(Of TreeList)
        Private ReadOnly _changedLists As New HashSet(Of TreeList)
        ''' <summary>
        ''' Deletions are kept by id alone, since only the key is needed to find the rows to remove.
        ''' </summary>
        Private ReadOnly _deletedLists As New HashSet(Of Guid)

#End Region 'Fields

#Region "Constructors"

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

            _contextFactory = contextFactory
        End Sub

#End Region 'Constructors

#Region "Methods"

        Public Sub Add(list As TreeList) Implements ITreeListRepository.Add
            ' Null is ignored, and a list that is already pending is not queued a second time.
            If list IsNot Nothing AndAlso
               Not _newLists.Contains(list) Then

                _newLists.Add(list)
            End If
        End Sub

        Public Sub Delete(list As TreeList) Implements ITreeListRepository.Delete
            If list IsNot Nothing Then
                ' A list that was never saved just leaves the insert queue, and no delete goes to
                ' the database.
                If _newLists.Contains(list) Then
                    _newLists.Remove(list)
                Else
                    _deletedLists.Add(list.TreeListUID)
                    ' Deletion replaces any pending update, so the row is not written to before it
                    ' is removed.
                    _changedLists.Remove(list)
                End If
            End If
        End Sub

        Public Sub MarkAsChanged(list As TreeList) Implements ITreeListRepository.MarkAsChanged
            ' A list that is still pending insert is skipped, because the insert reads its current
            ' values anyway.
            If list IsNot Nothing AndAlso
               Not _changedLists.Contains(list) AndAlso
               Not _newLists.Contains(list) Then

                _changedLists.Add(list)
            End If
        End Sub

        Public Sub ClearChanges() Implements ITreeListRepository.ClearChanges, IRepository.ClearChanges
            _newLists.Clear()
            _changedLists.Clear()
            _deletedLists.Clear()
        End Sub

        ''' <summary>
        ''' If staging or the commit throws, ClearChanges is not reached and the pending sets stay,
        ''' so the save can be tried again.
        ''' </summary>
        Public Sub SaveChanges() Implements ITreeListRepository.SaveChanges, IRepository.SaveChanges
            Using context = _contextFactory.Invoke()
                context.Database.Connection.Open()

                SaveChanges(context)

                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Updates run first, then deletes, then inserts, all staged on the given context until its
        ''' SaveChanges is called.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedLists.Count > 0 Then
                SaveChangedLists(context)
            End If
            If _deletedLists.Count > 0 Then
                SaveDeletedLists(context)
            End If
            If _newLists.Count > 0 Then
                SaveNewLists(context)
            End If
        End Sub

        Private Sub SaveNewLists(context As Entities)
            ' This Select is lazy and is only enumerated by AddRange, which takes each list's
            ' values as they are at that moment.
            Dim lists = _newLists.Select(Function(x) New SimpleLists() With {
                                             .BearbeiterUID = x.EditorUID,
                                             .BeobachterUID = x.ObserverUID,
                                             .Bezeichnung = x.Titel,
                                             .Kürzel = x.ShortName,
                                             .ErstellerUID = x.CreatorUID,
                                             .ErstelltAm = If(x.CreationDate = Nothing, Date.Now, x.CreationDate),
                                             .Farbe = x.Color,
                                             .GruppeUID = x.GroupUID,
                                             .IstVorlage = x.Template,
                                             .KategorieUID = x.CategoryUID,
                                             .LinkTyp = x.LinkTyp,
                                             .LinkUID = x.LinkUID,
                                             .ListenUID = x.TreeListUID,
                                             .MyDay = x.MyDay,
                                             .Notiz = x.Note,
                                             .Sichtbarkeit = x.Visibility,
                                             .Sort = x.SortId,
                                             .Status = x.State,
                                             .TreeTyp = TreeTyp.List,
                                             .TypUID = x.TypeUID
                                         })

            context.SimpleListsSet.AddRange(lists)
        End Sub

        Private Sub SaveChangedLists(context As Entities)
            Dim ids = _changedLists.Select(Function(x) x.TreeListUID)
            ' Every stored list is loaded and matched in memory against the changed ids, and a
            ' duplicate ListenUID in the table would make ToDictionary throw.
            Dim lists = context.SimpleListsSet.AsEnumerable().Where(Function(s) ids.Contains(s.ListenUID)).ToDictionary(Function(s) s.ListenUID, Function(s) s)

            Dim list As SimpleLists = Nothing
            For Each changedList In _changedLists
                ' A changed list with no stored row is skipped without error.
                If lists.TryGetValue(changedList.TreeListUID, list) Then
                    With list
                        ' Only these fields are copied, so the creator and the creation date of a
                        ' stored row are never changed by an update.
                        .Bezeichnung = changedList.Titel
                        .Kürzel = changedList.ShortName
                        .Sort = changedList.SortId
                        .Farbe = changedList.Color
                        .TypUID = changedList.TypeUID
                        .KategorieUID = changedList.CategoryUID
                        .GruppeUID = changedList.GroupUID
                        .TreeTyp = changedList.TreeTyp
                        .Status = changedList.State
                        .MyDay = changedList.MyDay
                        .LinkTyp = changedList.LinkTyp
                        .LinkUID = changedList.LinkUID
                        .IstVorlage = changedList.Template
                        .Notiz = changedList.Note

                        .BearbeiterUID = changedList.EditorUID
                        .BeobachterUID = changedList.ObserverUID
                        .Sichtbarkeit = changedList.Visibility
                    End With
                End If
            Next changedList
        End Sub

        Private Sub SaveDeletedLists(context As Entities)
            ' Item rows that point to a deleted list are removed first, and item rows with no list
            ' id are kept.
            context.SimpleListItemsSet.RemoveRange(
                context.SimpleListItemsSet.AsEnumerable().Where(
                    Function(s)
                        Return s.SimpleListUID.HasValue AndAlso
                               _deletedLists.Contains(s.SimpleListUID.Value)
                    End Function))
            context.SimpleListsSet.RemoveRange(
                context.SimpleListsSet.AsEnumerable().Where(
                    Function(s)
                        Return _deletedLists.Contains(s.ListenUID)
                    End Function))
        End Sub

        ''' <summary>
        ''' The stored lists, the reverse of SaveNewLists; callers filter the result in memory.
        ''' </summary>
        Private Shared Function GetLists(context As Entities) As List(Of TreeList)
            ' Every row is mapped, and the stored numbers for type, status, My Day, template,
            ' visibility and link type are cast back to their enums.
            Return context.SimpleListsSet.Select(Function(x) New TreeList With {
                .TreeListUID = x.ListenUID, .Titel = x.Bezeichnung, .ShortName = x.Kürzel, .SortId = x.Sort, .Color = x.Farbe, .Note = x.Notiz,
                .EditorUID = x.BearbeiterUID, .ObserverUID = x.BeobachterUID, .CreatorUID = x.ErstellerUID, .CreationDate = x.ErstelltAm,
                .TypeUID = x.TypUID, .CategoryUID = x.KategorieUID, .GroupUID = x.GruppeUID,
                .TreeTyp = CType(x.TreeTyp, TreeListTyp), .State = CType(x.Status, TreeListStatus), .MyDay = CType(x.MyDay, TreeListMyDay),
                .Template = CType(x.IstVorlage, TreeListVorlage), .Visibility = CType(x.Sichtbarkeit, Sichtbarkeitslevel),
                .LinkTyp = CType(x.LinkTyp, TreeListLinkTyp), .LinkUID = x.LinkUID}).ToList()
        End Function

        Public Function GetEmploymentLists(employmentId As Guid) As IEnumerable(Of TreeList) Implements ITreeListRepository.GetEmploymentLists
            Dim result As List(Of TreeList) = Nothing

            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                context.Database.Connection.Open()

                result = GetLists(context).
                             Where(Function(s)
                                       ' A list is returned if the employment is its creator, its
                                       ' editor or its observer, and null ids never match.
                                       Return (s.CreatorUID.HasValue AndAlso s.CreatorUID.Value = employmentId) OrElse
                                              (s.EditorUID.HasValue AndAlso s.EditorUID.Value = employmentId) OrElse
                                              (s.ObserverUID.HasValue AndAlso s.ObserverUID.Value = employmentId)
                                   End Function).
                             ToList
            End Using

            Return result
        End Function

        Public Function GetMyDayLists(employmentId As Guid) As IEnumerable(Of TreeList) Implements ITreeListRepository.GetMyDayLists
            Dim result As List(Of TreeList) = Nothing

            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                context.Database.Connection.Open()

                result =
                    GetLists(context).
                        Where(Function(s)
                                  ' Only lists the employment edits and that are flagged for My
                                  ' Day are returned, so creator and observer do not count here.
                                  Return s.EditorUID IsNot Nothing AndAlso
                                         s.EditorUID.Value = employmentId AndAlso
                                         s.MyDay = TreeListMyDay.Is
                              End Function).
                        ToList
            End Using

            Return result
        End Function

        Public Function GetLists(linkTyp As TreeListLinkTyp,
                                 linkId As Guid) As IEnumerable(Of TreeList) Implements ITreeListRepository.GetLists
            Dim result As List(Of TreeList) = Nothing

            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                context.Database.Connection.Open()

                result = GetLists(context).
                             Where(Function(s)
                                       ' Both the link type and the linked id must match.
                                       Return s.LinkTyp = linkTyp AndAlso
                                              s.LinkUID = linkId
                                   End Function).
                             ToList
            End Using

            Return result
        End Function

#End Region 'Methods

    End Class
End Namespace
