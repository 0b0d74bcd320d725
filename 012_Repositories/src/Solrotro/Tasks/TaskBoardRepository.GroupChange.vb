' Supports moving a board task into another group. AddMissingState reads one status record from
' the database and caches its display data in _stateInfos, returning whether the status exists.
' The SetNew…Info methods copy cached type, goal or chapter data onto the task and then refresh
' its grouping. A group id that is not in the matching cache leaves the task unchanged.
Imports DynamicInterfaceProxy
Imports HumanResourcesEnums
Imports Models.Solrotro.Tasks
Imports Repositories.TaskManagement

Namespace Solrotro.Tasks

    Partial Public Class TaskBoardRepository
        Inherits ListTaskRepository
        Implements ITaskBoardRepository

#Region "Fields"

#End Region ' Fields

#Region "Methods"

        Private Function AddMissingState(id As Guid) As Boolean
            Using db = _contextFactory.Invoke()
                db.SetAsReadOnly()

                ' The icon is looked up in SymboleSet only when SymbolUID has a value, so
                ' StateIcon stays Nothing otherwise. FirstOrDefault gives Nothing when no status
                ' has this id.
                Dim stateInfo = (From x In db.StatuswerteSet
                                 Where x.StatusUID = id
                                 Select x, icon = If(x.SymbolUID.HasValue, db.SymboleSet.FirstOrDefault(Function(s) s.SymbolUID = x.SymbolUID.Value), Nothing)).
                        Select(
                            Function(f) New BoardTask With {
                                .StateColor = f.x.Farbe,
                                .StateIcon = If(f.icon Is Nothing, Nothing, f.icon.SymbolKlein),
                                .StateName = f.x.Bezeichnung,
                                .StateSortId = f.x.SortId,
                                .StateType = CType(f.x.InternerWert, AufgabenStatusInternals),
                                .StateUID = CType(f.x.StatusUID, Guid?)
                            }).FirstOrDefault
                If stateInfo IsNot Nothing Then
                    ' The key is StateUID, which equals id, so later lookups for this status find
                    ' it in the cache.
                    _stateInfos.Add(stateInfo.StateUID.Value, stateInfo)
                    Return True
                End If

                Return False
            End Using
        End Function

        Private Sub SetNewTypInfo(task As BoardTask, newGroup As Guid)
            Dim info As BoardTask = Nothing
            If _typeInfos.TryGetValue(newGroup, info) Then
                task.TypeColor = info.TypeColor
                task.TypeIcon = info.TypeIcon
                task.TypeName = info.TypeName
                task.TypeSortId = info.TypeSortId
                task.TypeUID = info.TypeUID
                ' Grouping is recomputed only after every type field has been copied.
                SetTypGrouping(task)
            End If
        End Sub

        Private Sub SetNewGoalInfo(task As BoardTask, newGroup As Guid)
            Dim info As BoardTask = Nothing
            If _goalInfos.TryGetValue(newGroup, info) Then
                task.GoalId = info.GoalId
                task.GoalName = info.GoalName
                ' Runs only when newGroup is found in _goalInfos.
                SetGoalGrouping(task)
            End If
        End Sub

        Private Sub SetNewChapterInfo(task As BoardTask, newGroup As Guid)
            Dim info As BoardTask = Nothing
            If _chapterInfos.TryGetValue(newGroup, info) Then
                task.ChapterId = info.ChapterId
                task.ChapterName = info.ChapterName
                ' Runs only when newGroup is found in _chapterInfos.
                SetChapterGrouping(task)
            End If
        End Sub

#End Region ' Methods


    End Class

End Namespace
