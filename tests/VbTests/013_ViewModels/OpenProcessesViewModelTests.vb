Imports Models.CustomerManagement.ProcessList
Imports Models.Repositories
Imports ViewModels.CustomerManagement
Imports Xunit

''' <summary>
''' Feeds the open processes view model a hand-filled repository, so only the view model's query and
''' ordering decide which processes appear.
''' </summary>
Public Class OpenProcessesViewModelTests
    ''' <summary>Hands the view model's query to a list of processes, as a process list repository does.</summary>
    Private Class ProcessList
        Implements IProcessListRepository
        ''' <summary>
        ''' The test fills this list directly, and both repository methods read it.
        ''' </summary>
        Public Processes As New List(Of Process)
        Public Function GetProcess(processId As Guid) As Process Implements IProcessListRepository.GetProcess
            ' Single throws when no process, or more than one, has the id.
            Return Processes.Single(Function(x) x.ProcessUID = processId)
        End Function
        ''' <summary>
        ''' The business and department lists are ignored. Only the query's expression is applied,
        ''' run through AsQueryable as LINQ to Objects, so the view model's query alone decides the
        ''' result.
        ''' </summary>
        Public Function GetProcesses(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), query As IQuery(Of Process)) As IEnumerable(Of Process) Implements IProcessListRepository.GetProcesses
            Return Processes.AsQueryable().Where(query.AsExpression()).ToList()
        End Function
    End Class

    <Fact>
    Public Async Function OnlyUnpaidCanceledProcessesInTheDateRangeAreListed() As Task
        Dim repository As New ProcessList
        ' Process.Types.Canceled is cast to the enum type that Process.Type holds.
        Dim canceled = CType(Process.Types.Canceled, HumanResourcesEnums.Vorgangstypen)
        ' Every row but "early" and "late" fails one condition: "paid" has a payment date, "bill"
        ' is another type, and "before" lies before the start date. "late" is added first, so the
        ' expected order comes from the view model and not from the list.
        repository.Processes.AddRange({
            New Process With {.ProcessId = "late", .Type = canceled, .Day = #2031-03-02#, .CustomerName = "B"},
            New Process With {.ProcessId = "early", .Type = canceled, .Day = #2031-03-01#, .CustomerName = "A"},
            New Process With {.ProcessId = "paid", .Type = canceled, .Day = #2031-03-01#, .PaidAt = #2031-03-05#},
            New Process With {.ProcessId = "bill", .Type = HumanResourcesEnums.Vorgangstypen.Rechnung, .Day = #2031-03-01#},
            New Process With {.ProcessId = "before", .Type = canceled, .Day = #2030-12-31#}})
        Dim model As New OpenProcessesViewModel(repository, Nothing, Nothing, Nothing)
        ' Only the start date is set; both March rows fall within the range the view model keeps
        ' by default.
        model.StartDate = #2031-01-01#

        Await model.LoadProcessesAsync()
        Assert.Equal({"early", "late"}, model.Processes.Select(Function(x) x.ProcessId))
    End Function
End Class
