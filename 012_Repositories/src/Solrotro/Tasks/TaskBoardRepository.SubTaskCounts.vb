' Counts, for each requested parent task, its child tasks of type Aufgabe and how many of those
' are finished. A status query is composed into the task query to map each child's status to its
' internal state.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Solrotro
Imports Models.Solrotro.Tasks
Imports Repositories.TaskManagement

Namespace Solrotro.Tasks

    Partial Public Class TaskBoardRepository
        Inherits ListTaskRepository
        Implements ITaskBoardRepository


#Region "Manager für anzahl der teilaufgaben"


        ''' <summary>
        ''' Keys are parent task IDs; Item1 is the child count and Item2 the finished count. Parents
        ''' without matching children are absent from the result, not mapped to zero.
        ''' </summary>
        Private Function GetSubTaskCounts(ByVal context As Entities, ByVal taskIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, Tuple(Of Integer, Integer))
            ' Holds only task-status rows; the query below reads just StateUID and InternalState
            ' from it.
            Dim states = From x In context.StatuswerteSet
                         Let icon = If(x.SymbolUID.HasValue, context.SymboleSet.FirstOrDefault(Function(s) s.SymbolUID = x.SymbolUID.Value).SymbolMittel, Nothing)
                         Where x.Typ = SystemStatusTypen.AufgabenStatus
                         Select New With {.StateUID = x.StatusUID, .Name = x.Bezeichnung, .ShortName = x.Kürzel, .Icon = icon, .InternalState = CType(x.InternerWert, AufgabenStatusInternals), .SortId = x.SortId}

            ' A child with no status, or an unmatched one, counts as Einhängen, so it adds to the
            ' total but not to the finished count. Example: children Fertig, unset and Einhängen
            ' give Tuple(3, 1).
            Return (From x In context.TasksSet
                    Let state = If(x.StatusUID.HasValue, states.FirstOrDefault(Function(s) s.StateUID = x.StatusUID.Value), Nothing)
                    Where x.ParentTaskUID.HasValue AndAlso taskIds.Contains(x.ParentTaskUID.Value) AndAlso x.Art = TaskTypes.Aufgabe
                    Select TaskUID = x.ParentTaskUID.Value, InternalState = If(state Is Nothing, AufgabenStatusInternals.Einhängen, state.InternalState)
                    Group By TaskUID Into Group).ToDictionary(Function(s) s.TaskUID, Function(s) Tuple.Create(s.Group.Count, s.Group.Where(Function(g) g.InternalState = AufgabenStatusInternals.Fertig).Count))
        End Function

#End Region

    End Class

End Namespace
