Imports HumanResourcesEnums
Imports ViewModels.Common.Commands
Imports Lorvator.DataModels.HumanResources

Namespace Common
    ''' <summary>
    ''' Bietet Funktionen zum Setzen von Statuswerten.
    ''' </summary>
    Public Class SetObjectState : Implements ISetObjectState

#Region "Private Fields"
        Private _contextFactory As Func(Of Entities)
#End Region ' Private Fields

#Region "Constructor"
        ''' <summary>
        ''' Eine Factory, die eine neue Instanz des Datenmodells erzeugen kann.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub
#End Region ' Constructor

#Region "Change Object State"
        ''' <summary>
        ''' Sets the task's status to the non-cancelled type-1 entry with the given internal value,
        ''' preferring the default entry, otherwise the one with the lowest SortId. Returns without
        ''' saving when no such status or no such task exists.
        ''' </summary>
        Sub SetTaskState(taskId As Guid, state As AufgabenStatusInternals) Implements ISetObjectState.SetTaskState

            Using ctx As Entities = _contextFactory.Invoke()

                ' Opening the connection explicitly keeps it open for all queries and the save of
                ' this context instead of per command.
                ctx.Database.Connection.Open()

                ' Alle nicht stornierten Statuswerte für Aufträge
                Dim statusQuery = From s As Statuswerte In ctx.StatuswerteSet
                                  Where s.Typ = StatuswerteTypen.Task AndAlso Not s.Storno

                ' Hole den gewünschten Status
                Dim status As Statuswerte = statusQuery.FirstOrDefault(Function(s) s.IstStandard AndAlso s.InternerWert = state)

                ' Wenn kein passender Status-Eintrag gefunden werden konnte
                If status Is Nothing Then

                    ' Nimm stattdessen den ersten Status mit dem gewünschten internen Wert, auch wenn er nicht der Standard ist.
                    status = (From s In statusQuery
                              Order By s.SortId).FirstOrDefault(Function(s) s.InternerWert = state)

                    ' Wenn selbst jetzt noch kein Status gefunden wurde, gibt es nichts zu setzen.
                    If status Is Nothing Then Return
                End If


                ' Hole das zu aktualisierende Task-Objekt
                Dim task As Tasks = ctx.TasksSet.FirstOrDefault(Function(s) s.TaskUID = taskId)

                ' An unknown task id changes nothing and raises no error.
                If task Is Nothing Then Return

                task.StatusUID = status.StatusUID


                ctx.SaveChanges()
            End Using

        End Sub
#End Region ' Change Object State

    End Class
End Namespace
