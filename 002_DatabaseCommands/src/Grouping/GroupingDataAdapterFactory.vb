' Supplies grouping code with task contexts and task folders along with all of their ancestors.
' The factory hands its context factory to each adapter it creates, and each adapter builds its
' own repository from it. Both adapters first load every item. Then, for each requested id, they
' add the item and follow its ParentUID links upward until an empty or unknown parent ends the
' chain.
Imports System.Linq
Imports Repositories.TaskManagement
Imports ViewModels.Grouping.DataAdapter
Imports System
Imports Lorvator.DataModels.HumanResources
Imports Models.TaskManagement

Namespace Grouping
  Public Class GroupingDataAdapterFactory
    Implements IGroupingDataAdapterFactory

    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Rejects a null factory at construction, so the adapters created later never receive one.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
      _contextFactory = contextFactory
    End Sub

    Public Function GetTaskContextGroupingDataAdapter() As ITaskContextGroupingDataAdapter Implements IGroupingDataAdapterFactory.GetTaskContextGroupingDataAdapter
      Return New TaskContextGroupingDataAdapter(_contextFactory)
    End Function

    Public Function GetTaskFolderGroupingDataAdapter() As ITaskFolderGroupingDataAdapter Implements IGroupingDataAdapterFactory.GetTaskFolderGroupingDataAdapter
      Return New TaskFolderGroupingDataAdapter(_contextFactory)
    End Function

  End Class

  Public Class TaskContextGroupingDataAdapter
    Implements ITaskContextGroupingDataAdapter

    Private _repository As TaskContextsRepository

    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
      _repository = New TaskContextsRepository(contextFactory)
    End Sub

    Public Function GetTaskContextsWithParents(ids As IEnumerable(Of Guid)) As IEnumerable(Of TaskContext) Implements ITaskContextGroupingDataAdapter.GetTaskContextsWithParents
      Dim allContexts = _repository.GetCurrentContexts(True)
      Dim contexts As New List(Of TaskContext)
      ' An empty Guid among the ids yields a synthetic entry named Keiner with color -1, because
      ' no stored context carries that UID.
      If ids.Contains(Guid.Empty) Then contexts.Add(New TaskContext() With {.Color = -1, .ContextUID = Guid.Empty, .Name = "Keiner"})

      ' For a requested C with the chain C -> B -> A -> empty, the result is C, B, A. Ancestors
      ' are not deduplicated: two requested items that share a parent add that parent twice, and a
      ' requested item that is also an ancestor appears twice.
      For Each context In allContexts.Where(Function(x) ids.Contains(x.ContextUID))
        contexts.Add(context)
        If context.ParentUID <> Guid.Empty Then
          Dim parentUID As Guid = context.ParentUID
          While parentUID <> Guid.Empty
            Dim parent = allContexts.FirstOrDefault(Function(x) x.ContextUID = parentUID)
            If parent IsNot Nothing Then
              contexts.Add(parent)
              parentUID = parent.ParentUID
            Else
              parentUID = Guid.Empty
            End If
          End While
        End If
      Next
      Return contexts
    End Function

  End Class

  Public Class TaskFolderGroupingDataAdapter
    Implements ITaskFolderGroupingDataAdapter

    Private _repository As FoldersRepository

    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
      _repository = New FoldersRepository(contextFactory)
    End Sub

    Public Function GetFoldersWithParents(ids As IEnumerable(Of Guid)) As IEnumerable(Of TaskFolder) Implements ITaskFolderGroupingDataAdapter.GetFoldersWithParents
      '!!!! Load all folders
      Dim allFolders = _repository.GetAllFolders()
      Dim folders As New List(Of TaskFolder)
      ' Folders are keyed by ProjectUID, both to match the requested ids and to resolve parents;
      ' unlike contexts, an empty id adds no placeholder entry.
      For Each folder In allFolders.Where(Function(x) ids.Contains(x.ProjectUID))
        folders.Add(folder)
        If folder.ParentUID <> Guid.Empty Then
          Dim parentUID As Guid = folder.ParentUID
          While parentUID <> Guid.Empty
            Dim parent = allFolders.FirstOrDefault(Function(x) x.ProjectUID = parentUID)
            If parent IsNot Nothing Then
              folders.Add(parent)
              parentUID = parent.ParentUID
            Else
              parentUID = Guid.Empty
            End If
          End While
        End If
      Next
      Return folders
    End Function

  End Class
End Namespace
