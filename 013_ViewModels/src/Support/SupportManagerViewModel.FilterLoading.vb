' Loads the business, department and project filter lists from an Entities context and publishes
' each one to a bindable property. Each loader follows the same path: it sets IsBusy, runs the
' query on a Task.Factory task, awaits it and assigns the result. A failure goes to
' _exceptionHandler, and the property then keeps its earlier value. IsBusy is cleared in Finally.
' Every loaded entry starts with IsSelected set to True.
Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports System.Threading.Tasks
Imports DevExpressHelpers
Imports ExtensionMethods.Validations
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.Support
Imports ViewModels.Support.SupportManagerViewModel.SupportCallType

Namespace Support
Partial Public Class SupportManagerViewModel
Inherits ViewModelBase
#Region "Methods"
    ''' <summary>
    ''' Builds FilterBusinesses from the business table. The assignment only happens after a
    ''' successful await, so a failed query never replaces the current list.
    ''' </summary>
    Private Async Function LoadFilterBusinesses(ByVal context As Entities) As Task
        Try
            IsBusy = True
            Dim tsk As Task(Of ObservableCollection(Of FilterData(Of Guid)))
            tsk = Task.Factory.StartNew(Function()
                                            ' Only non-cancelled rows whose id is in
                                            ' _globalFilterBusinessIds are kept. An empty
                                            ' selection yields an empty list. ToList runs the
                                            ' query inside the task, off the calling thread.
                                            Return New ObservableCollection(Of FilterData(Of Guid))(context.FST_BetriebeSet.Where(Function(x) x.Storno = False AndAlso _globalFilterBusinessIds.Contains(x.BetriebUID)).Select(Function(x) New FilterData(Of Guid) With {.Color = x.Farbe, .IsSelected = True, .Name = x.Bezeichnung, .ShortName = x.Kürzel, .Value = x.BetriebUID}).ToList)
                                        End Function)
            ' Awaiting before reading Result means Result does not block here. An exception thrown
            ' inside the query task is rethrown at this Await and handled by the Catch below.
            Await tsk
            FilterBusinesses = tsk.Result
        Catch ex As Exception
            Me._exceptionHandler.HandleException("Fehler beim laden der Betriebe", ex, NameOf(LoadFilterBusinesses))
        Finally
            IsBusy = False
        End Try
    End Function
    ''' <summary>
    ''' Works like LoadFilterBusinesses, but keeps only departments whose AbteilungUID is in
    ''' _globalFilterDepartmentIds. An empty id set therefore yields an empty FilterDepartments.
    ''' </summary>
    Private Async Function LoadFilterDepartments(ByVal context As Entities) As Task
        Try
            IsBusy = True
            Dim tsk As Task(Of ObservableCollection(Of FilterData(Of Guid)))
            tsk = Task.Factory.StartNew(Function()
                                            Return New ObservableCollection(Of FilterData(Of Guid))(context.FST_AbteilungenSet.Where(Function(x) x.Storno = False AndAlso _globalFilterDepartmentIds.Contains(x.AbteilungUID)).Select(Function(x) New FilterData(Of Guid) With {.Color = x.Farbe, .IsSelected = True, .Name = x.Bezeichnung, .ShortName = x.Kürzel, .Value = x.AbteilungUID}).ToList)
                                        End Function)
            Await tsk
            FilterDepartments = tsk.Result
        Catch ex As Exception
            Me._exceptionHandler.HandleException("Fehler beim laden der Betriebe", ex, NameOf(LoadFilterDepartments))
        Finally
            IsBusy = False
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other two loaders, projects are not narrowed by a global id set. Every project
    ''' whose Storno flag is False is listed.
    ''' </summary>
    Private Async Function LoadFilterProjects(ByVal context As Entities) As Task
        Try
            IsBusy = True
            Dim tsk As Task(Of ObservableCollection(Of FilterData(Of Guid)))
            tsk = Task.Factory.StartNew(Function()
                                            Return New ObservableCollection(Of FilterData(Of Guid))(context.FST_ProjekteSet.Where(Function(x) x.Storno = False).Select(Function(x) New FilterData(Of Guid) With {.Color = x.Farbe, .IsSelected = True, .Name = x.Bezeichnung, .ShortName = x.Kürzel, .Value = x.ProjektUID}).ToList)
                                        End Function)
            Await tsk
            ' The list is replaced as a whole rather than edited in place, so bindings see a new
            ' collection instance.
            FilterProjects = tsk.Result
        Catch ex As Exception
            Me._exceptionHandler.HandleException("Fehler beim laden der Betriebe", ex, NameOf(LoadFilterProjects))
        Finally
            IsBusy = False
        End Try
    End Function
#End Region
End Class
End Namespace
