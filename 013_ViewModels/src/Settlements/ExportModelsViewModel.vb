' Lets the user pick settlement models and save them as an indented JSON file, together with
' matching default assignments and the surcharge groups. The constructor wraps each model in a
' selectable entry and subscribes to its selection event, so that CanExportData notifications
' follow the selection. The same subscriptions are moved when Models is replaced and removed on
' Dispose. ExportModelsAsync checks CanExportData and asks for a save path. It then builds and
' writes the export on a background task while BusyOperations is raised.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports Models
Imports Models.Settlements
Imports Newtonsoft.Json
Imports ViewModels.IO.Commands
Imports ViewModels.Services

Namespace Settlements
Partial Public Class ExportModelsViewModel
    Inherits ViewModels.ViewModelBase
    Implements IDisposable

#Region "CTOR"

    Public Sub New(models As IEnumerable(Of SettlementModel), defaultAssignments As IEnumerable(Of ModelDefaultAssignment), surchargeGroups As IEnumerable(Of SurchargeGroup), getFilePathCommand As IGetFilePathCommand, Optional exceptionHandler As IExceptionHandler = Nothing, Optional localizationService As IViewModelStringsService = Nothing)

        ' Models are sorted by NameLong and all start selected, so export is possible at once; a
        ' null argument gives an empty list.
        Me._models = If(models IsNot Nothing, models.OrderBy(Function(x) x.NameLong).Select(Function(x) New Selectable(Of SettlementModel) With {.IsSelected = True, .SelectableObject = x}).ToList, New List(Of Selectable(Of SettlementModel)))

        ' Null inputs become empty arrays, so the filtering in GetExportResult and the
        ' serialization never meet Nothing.
        Me._defaultAssignments = If(defaultAssignments, New ModelDefaultAssignment() {})
        Me._surchargeGroups = If(surchargeGroups, New SurchargeGroup() {})
        Me._exceptionHandler = exceptionHandler
        Me._localizationService = localizationService
        Me._getFilePathCommand = getFilePathCommand
        AddSelectionChangedListeners()

    End Sub

#End Region 'CTOR

#Region "Fields"

    Private _models As IList(Of Selectable(Of SettlementModel))

    Private _getFilePathCommand As IGetFilePathCommand
    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService
    Private _defaultAssignments As IEnumerable(Of ModelDefaultAssignment)
    Private _surchargeGroups As IEnumerable(Of SurchargeGroup)

#End Region 'Fields

#Region "Properties"

    Public Property Models As IList(Of Selectable(Of SettlementModel))
        Get
            Return _models
        End Get
        Set(value As IList(Of Selectable(Of SettlementModel)))
            ' Handlers are detached from the old list before the swap and attached to the new one,
            ' so entries of a replaced list no longer raise CanExportData notifications here.
            If Not Object.Equals(_models, value) Then
                RemoveSelectionChangedListeners()
                _models = value
                OnPropertyChanged("Models")
                AddSelectionChangedListeners()
            End If
        End Set
    End Property

    Private Sub AddSelectionChangedListeners()
        If _models.Count <> 0 Then
            For Each setting In _models
                AddHandler setting.IsSelectedChanged, AddressOf OnSelectionChanged
            Next
        End If
    End Sub

    Private Sub RemoveSelectionChangedListeners()
        If _models.Count <> 0 Then
            For Each model In _models
                RemoveHandler model.IsSelectedChanged, AddressOf OnSelectionChanged
            Next
        End If
    End Sub

    Private Sub OnSelectionChanged(item As Selectable(Of SettlementModel))
        OnPropertyChanged("CanExportData")
    End Sub

    Public ReadOnly Property CanExportData As Boolean
        Get
            ' Returns False without a path command or with no models; otherwise the loop stops at
            ' the first selected entry, e.g. selections False, True, False end after two checks
            ' and give True.
            If _getFilePathCommand Is Nothing OrElse _models.Count = 0 Then Return False
            Dim anySelected As Boolean = False
            Dim i As Integer = 0
            While (i < _models.Count AndAlso Not anySelected)
                anySelected = _models(i).IsSelected
                i += 1
            End While
            Return anySelected
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    Private Function GetExportResult() As ModelExportResult
        Dim selectedModels = _models.Where(Function(x) x.IsSelected).Select(Function(x) x.SelectableObject).ToList()
        ' A set of the selected model ids serves the membership test below; assignments are kept
        ' only when business, department and employment group ids are all empty, while surcharge
        ' groups are exported unfiltered.
        Dim ids As New HashSet(Of Guid)(selectedModels.Select(Function(x) x.SettlementModelUID))

        'only export default assignments for selected models
        Dim filteredDefaults As IEnumerable(Of ModelDefaultAssignment) = _defaultAssignments.Where(Function(x) x.BusinessUID = Guid.Empty AndAlso x.DepartmentUID = Guid.Empty AndAlso x.EmploymentGroupUID = Guid.Empty AndAlso ids.Contains(x.ModelUID))

        Return New ModelExportResult() With {.DefaultAssignments = filteredDefaults, .Models = selectedModels, .SurchargeGroups = _surchargeGroups}
    End Function

    Private Sub ExportModels(path As String, exportData As ModelExportResult)
        Dim jsonString As String = JsonConvert.SerializeObject(exportData, Formatting.Indented)
        ' Append is False, so an existing file at the path is overwritten, and the text is written
        ' as UTF-8.
        Using stream As New StreamWriter(path, False, Encoding.UTF8)
            stream.Write(jsonString)
        End Using
    End Sub

    Public Async Function ExportModelsAsync() As Task(Of Boolean)
        ' The guard is checked again here because callers may invoke this directly; a blank path
        ' returns False before the busy counter is touched.
        If Not (CanExportData) Then Return False
        Dim path = _getFilePathCommand.GetSaveFilePath("Conga Abrechnungsmodelle (*.cngabrmo)|*.cngabrmo")
        If String.IsNullOrWhiteSpace(path) Then Return False
        Try
            ' The counter is raised inside Try so the Finally lowers it again on every exit,
            ' including when the export throws.
            BusyOperations += 1
            Await Task.Run(Sub()
                               Dim modelExportResult = GetExportResult()
                               ExportModels(path, modelExportResult)
                           End Sub)
            Return True
        Catch ex As Exception
            ' Both services are optional; without a handler the exception is swallowed and only
            ' the False result signals the failure.
            _exceptionHandler?.HandleException(_localizationService?.ErrorExportingData, ex, "ExportModelsAsync")
            Return False
        Finally
            BusyOperations -= 1
        End Try
    End Function

#End Region 'Methods

#Region "IDisposable Support"

    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated Dispose calls detach the selection handlers only once.
        If Not disposedValue Then
            If disposing Then
                RemoveSelectionChangedListeners()
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

#End Region 'IDisposable Support

End Class
End Namespace
