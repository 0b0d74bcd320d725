' Backs an editor for export definitions. LoadExportsAsync fills the export list from the data
' source and selects the first entry. The properties prefixed with Export pass reads and writes
' through to the selected export. Changing the selection or the export type rebuilds the data
' provider and the field list, and the field list in turn resets the field selection. Field moves,
' additions and removals update both the export model and the observable field list. Removed
' exports are collected until SaveChangesAsync hands them to the data source.
Imports System.Threading.Tasks
Imports GLExports
Imports GLExports.Exporters
Imports Models.Common
Imports ViewModels.IO.Commands
Imports ViewModels.Services
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Linq
Imports System.Text
Imports ViewModels.Exports

Namespace Exports

	Partial Public Class ExportDefinitionsViewModel
		Inherits ViewModelBase

		#Region "Private fields"

		''' <summary>
		''' Each data provider built in GetDataProvider receives this factory. The constructor
		''' rejects Nothing.
		''' </summary>
		Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
		Private _dataSource As IExportDefinitionsDataSource
		Private _enumNamesService As IExportsEnumNamesService
		Private _exceptionHandler As IExceptionHandler

		''' <summary>
		''' Starts as an empty collection, so CreateNewExport and DeleteSelectedExport work before
		''' any load has run.
		''' </summary>
		Private _exports As New ObservableCollection(Of Export)
		Private _dataProvider As IDataProvider
		Private _selectedExport As Export
		Private _exportFields As ObservableCollection(Of NameValuePair(Of Integer))
		Private _selectedField As NameValuePair(Of Integer)
		Private _selectFieldsCommand As ISelectExportFieldsCommand
		Private _getFileCommand As IGetFilePathCommand
		''' <summary>
		''' Holds exports removed from the list until SaveChangesAsync passes them to the data
		''' source and clears it.
		''' </summary>
		Private _deletedExports As New List(Of Export)

		Private _exportTypes As IEnumerable(Of NameValuePair(Of ExportTypes)) = New List(Of NameValuePair(Of ExportTypes))
		Private _exporterTypes As IEnumerable(Of NameValuePair(Of ExporterTypes)) = New _
			List(Of NameValuePair(Of ExporterTypes))

		#End Region

		#Region "Public properties"

		Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities),
		               dataSource As IExportDefinitionsDataSource, exceptionHandler As IExceptionHandler,
		               enumNamesService As IExportsEnumNamesService, getFileCommand As IGetFilePathCommand,
		               selectFieldsCommand As ISelectExportFieldsCommand)

			' Only these two dependencies are mandatory. Every later use of the other four is
			' guarded by ?. or an explicit Nothing check, so they may be omitted.
			If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
			If dataSource Is Nothing Then Throw New ArgumentNullException(NameOf(dataSource))

			_contextFactory = contextFactory
			_dataSource = dataSource
			_exceptionHandler = exceptionHandler
			_enumNamesService = enumNamesService
			_getFileCommand = getFileCommand
			_selectFieldsCommand = selectFieldsCommand

			' Both lists are built once from the enum members. Display names come from the names
			' service, or are Nothing when no service was supplied.
			_exporterTypes = NameValuePair(Of ExporterTypes).CreateList(Of Integer)(
				Function(x) enumNamesService?.GetName(x),
				Function(x) CInt(x.Value))
			_exportTypes = NameValuePair(Of ExportTypes).CreateList(Of Integer)(
				Function(x) enumNamesService?.GetName(x),
				Function(x) CInt(x.Value))
		End Sub

		''' <summary>
		''' Obserable collection of available exports
		''' </summary>
		Public Property Exports As ObservableCollection(Of Export)
			Get
				Return _exports
			End Get
			Set

				' Replacing the collection moves the selection to its first export, or clears it.
				' That change cascades through SelectedExport into DataProvider, ExportFields and
				' SelectedField.
				If Not Equals(_exports, Value) Then
					_exports = Value
					OnPropertyChanged(NameOf(Exports))

					If Value Is Nothing Then
						SelectedExport = Nothing
					Else
						SelectedExport = Value.FirstOrDefault()
					End If

				End If

			End Set
		End Property

		''' <summary>
		''' The IDataProvider of the selected export.
		''' </summary>
		Public Property DataProvider As IDataProvider
			Get
				Return _dataProvider
			End Get
			Private Set
				If Not Equals(_dataProvider, Value) Then
					_dataProvider = Value
					OnPropertyChanged(NameOf(DataProvider))
				End If
			End Set
		End Property

		Public ReadOnly Property ExportTypes As IEnumerable(Of NameValuePair(Of ExportTypes))
			Get
				Return _exportTypes
			End Get
		End Property

		Public ReadOnly Property ExporterTypes As IEnumerable(Of NameValuePair(Of ExporterTypes))
			Get
				Return _exporterTypes
			End Get
		End Property

		Public Property SelectedExport As Export
			Get
				Return _selectedExport
			End Get
			Set

				' All pass-through properties are notified first. The provider and field list are
				' rebuilt afterwards, so bindings never see fields from the previous export paired
				' with the new selection.
				If Not Equals(_selectedExport, Value) Then
					_selectedExport = Value
					OnPropertyChanged(NameOf(SelectedExport))
					OnPropertyChanged(NameOf(ExportDefinitionFile))
					OnPropertyChanged(NameOf(ExportExporter))
					OnPropertyChanged(NameOf(ExportExporterType))
					OnPropertyChanged(NameOf(ExportName))
					OnPropertyChanged(NameOf(ExportType))
					OnPropertyChanged(NameOf(IsExportSelected))
					DataProvider = GetDataProvider()
					ExportFields = GetExportFields()
				End If

			End Set
		End Property

		Public Property ExportDefinitionFile As String
			Get
				Return _selectedExport?.DefinitionFile
			End Get
			Set

				If _selectedExport IsNot Nothing AndAlso
				   Not String.Equals(_selectedExport.DefinitionFile, Value) Then
					_selectedExport.DefinitionFile = Value
					OnPropertyChanged(NameOf(ExportDefinitionFile))
				End If

			End Set
		End Property

		Public ReadOnly Property ExportExporter As IExporter
			Get
				Return _selectedExport?.Exporter
			End Get
		End Property

		Public Property ExportExporterType As ExporterTypes
			Get
				' With no selection or no exporter, this returns the default ExporterTypes value.
				Return (_selectedExport?.Exporter?.Type).GetValueOrDefault()
			End Get
			Set

				' The getter comparison means the exporter is only replaced on a real change. The
				' factory runs before the assignment, so if it throws, the error is reported and
				' the export keeps its previous exporter.
				If _selectedExport IsNot Nothing AndAlso
				   ExportExporterType <> Value Then

					Try
						_selectedExport.Exporter = ExporterFactory.GetExporterForType(Value)
						OnPropertyChanged(NameOf(ExportExporter))
						OnPropertyChanged(NameOf(ExportExporterType))
					Catch ex As Exception
						_exceptionHandler?.HandleException("Fehler beim Setzen des Exporter-Typs", ex,
						                                   NameOf(ExportExporterType))
					End Try

				End If

			End Set
		End Property

		Public Property ExportName As String
			Get
				Return _selectedExport?.Name
			End Get
			Set

				If _selectedExport IsNot Nothing AndAlso
				   Not String.Equals(_selectedExport.Name, Value) Then
					_selectedExport.Name = Value
					OnPropertyChanged(NameOf(ExportName))
				End If

			End Set
		End Property

		Public Property ExportType As ExportTypes
			Get
				' With no selection this reports Times, the same type CreateNewExport gives new
				' exports.
				Return If(_selectedExport?.Type, GLExports.ExportTypes.Times)
			End Get
			Set

				If _selectedExport IsNot Nothing AndAlso
				   Not _selectedExport.Type = Value Then
					_selectedExport.Type = Value
					OnPropertyChanged(NameOf(ExportType))
					' The stored field numbers are kept, but GetExportFields now names them using
					' the enum of the new type. The provider is also replaced, because each type
					' has its own provider class.
					ExportFields = GetExportFields()
					DataProvider = GetDataProvider()
				End If

			End Set
		End Property

		Public ReadOnly Property IsExportSelected As Boolean
			Get
				Return _selectedExport IsNot Nothing
			End Get
		End Property

		Private Function GetDataProvider() As IDataProvider
			If _selectedExport Is Nothing Then
				Return Nothing
			End If

			Select Case _selectedExport.Type
				Case GLExports.ExportTypes.Times
					' The data range runs from now to seven days ahead. It is fixed when the
					' provider is created, at selection or type change, not when ExportAsync runs.
					Return New ExportTimesDataProvider(_contextFactory, DateTime.Now, DateTime.Now.AddDays(7))
				Case GLExports.ExportTypes.Absences
					Return New AbsencesDataProvider(_contextFactory, DateTime.Now, DateTime.Now.AddDays(7))
			End Select

			' Types without a case get no provider, and ExportAsync then does nothing for them.
			Return Nothing
		End Function

		Private Function GetExportFields() As ObservableCollection(Of NameValuePair(Of Integer))
			If _selectedExport Is Nothing Then
				Return Nothing
			End If
			Dim exportFields As IEnumerable(Of NameValuePair(Of Integer)) = Nothing

			Select Case _selectedExport.Type
				Case GLExports.ExportTypes.Times
					' Each number in the export's Fields becomes a pair, keeping the order of
					' Fields. The number is cast to the type's field enum to look up its display
					' name.
					exportFields = NameValuePair(Of Integer).CreateList(Function(x) _enumNamesService?.GetName _
						(CType(x, GLExports.Times.TimeFields)), _selectedExport.Fields)
				Case GLExports.ExportTypes.Absences
					exportFields = NameValuePair(Of Integer).CreateList(Function(x) _enumNamesService?.GetName _
						(CType(x, GLExports.Absences.AbsenceFields)), _selectedExport.Fields)
			End Select

			Return New ObservableCollection(Of NameValuePair(Of Integer))(exportFields)
		End Function

		Public Property ExportFields As ObservableCollection(Of NameValuePair(Of Integer))
			Get
				Return _exportFields
			End Get
			Private Set
				' Every new list, including the one rebuilt by AddFields, moves the field
				' selection back to its first entry.
				If Not Equals(_exportFields, Value) Then
					_exportFields = Value
					OnPropertyChanged(NameOf(ExportFields))

					If Value Is Nothing Then
						SelectedField = Nothing
					Else
						SelectedField = Value.FirstOrDefault()
					End If

				End If
			End Set
		End Property

		Public Property SelectedField As NameValuePair(Of Integer)
			Get
				Return _selectedField
			End Get
			Set
				If Not Equals(_selectedField, Value) Then
					_selectedField = Value
					OnPropertyChanged(NameOf(SelectedField))
					OnPropertyChanged(NameOf(IsFieldSelected))
				End If
			End Set
		End Property

		Public ReadOnly Property IsFieldSelected As Boolean
			Get
				Return _selectedField IsNot Nothing
			End Get
		End Property

		Public Sub MoveFieldDown()

			If _selectedField Is Nothing OrElse
			   _selectedExport Is Nothing Then
				Return
			End If

			' The export model does the actual reordering. The returned index is the slot the
			' selected field should move into, and -1 means no move happened. Example: selected
			' field at 2, returned 3, so the entry at 3 goes to 2 and the selected field goes to
			' 3.
			Dim oldIndex As Integer = _selectedExport.MoveFieldDown(_selectedField.Value)

			If oldIndex <> -1 Then
				' The entry being displaced is captured before any slot is overwritten, so the
				' swap loses nothing.
				Dim tempField As NameValuePair(Of Integer) = _exportFields(oldIndex)
				Dim movedField = _selectedField

				_exportFields(_exportFields.IndexOf(movedField)) = tempField
				_exportFields(oldIndex) = movedField

				SelectedField = movedField
			End If

		End Sub

		Public Sub MoveFieldUp()
			If _selectedField Is Nothing OrElse
			   _selectedExport Is Nothing Then
				Return
			End If

			' Same swap as MoveFieldDown, now toward the front. Example: selected field at 4,
			' returned 3, so the entries at 3 and 4 trade places.
			Dim oldIndex As Integer = _selectedExport.MoveFieldUp(_selectedField.Value)

			If oldIndex <> -1 Then
				Dim tempField = _exportFields(oldIndex)
				Dim movedField = _selectedField

				_exportFields(_exportFields.IndexOf(movedField)) = tempField
				_exportFields(oldIndex) = movedField

				SelectedField = movedField
			End If
		End Sub

		Public Sub AddFields()
			If _selectedExport Is Nothing OrElse _selectFieldsCommand Is Nothing Then
				Return
			End If

			' The dialog only offers fields not already in the export. A Nothing result leaves the
			' export unchanged.
			Dim fields = _selectFieldsCommand.GetFields(GetSelectableFields())
			If fields IsNot Nothing Then

				_selectedExport.AddFields(fields.Select(Function(x) x.Value))
				' The list is rebuilt from the model rather than appended to, so it matches the
				' model's order. The selection returns to the first field.
				ExportFields = GetExportFields()
			End If

		End Sub

		''' <summary>
		''' Relies on _selectedExport being set. The only caller, AddFields, checks this before
		''' calling.
		''' </summary>
		Private Function GetSelectableFields() As IEnumerable(Of NameValuePair(Of Integer))
			Dim selectableFields As IEnumerable(Of NameValuePair(Of Integer)) = Nothing

			Select Case _selectedExport.Type
				Case GLExports.ExportTypes.Times
					' Every member of the field enum is converted to its integer value, which is
					' the value stored in Fields.
					Dim fieldValues = From timeField In [Enum].GetValues(GetType(GLExports.Times.TimeFields))
					                  Select CInt(timeField)

					selectableFields = NameValuePair(Of Integer).CreateList(Of String)(
						Function(x) _enumNamesService?.GetName(CType(x, GLExports.Times.TimeFields)),
						Function(x) x.Name, fieldValues)
					Exit Select
				Case GLExports.ExportTypes.Absences
					Dim fieldValues = From absenceField In [Enum].GetValues(GetType(GLExports.Absences.AbsenceFields))
					                  Select CInt(absenceField)

					selectableFields = NameValuePair(Of Integer).CreateList(Of String)(
						Function(x) _enumNamesService?.GetName(CType(x, GLExports.Absences.AbsenceFields)),
						Function(x) x.Name, fieldValues)
			End Select

			'remove already exported fields
			If selectableFields Is Nothing Then Return Nothing

			' Where is lazy. The filter runs against Fields when the select-fields command
			' enumerates it, inside AddFields, before any new fields are added.
			Return selectableFields.Where(
				Function(x) Not _selectedExport.Fields.Contains(x.Value))
		End Function

		Public Sub DeleteSelectedField()
			If _selectedField Is Nothing Then
				Return
			End If

			' The model and the view list are changed separately to stay in step. The selection
			' then falls to the first remaining field, or to Nothing when the list is empty.
			_selectedExport.RemoveField(_selectedField.Value)
			_exportFields.Remove(_selectedField)
			SelectedField = _exportFields.FirstOrDefault()
		End Sub

		Public Sub CreateNewExport()
			' A new export starts with type Times, a CSV exporter and no definition file.
			' Selecting it immediately builds its provider and an empty field list.
			Dim newExport = New Export With {.Type = GLExports.ExportTypes.Times}
			newExport.Name = "Neuer Export"
			newExport.Exporter = ExporterFactory.GetExporterForType(GLExports.Exporters.ExporterTypes.CSV)
			_exports.Add(newExport)
			SelectedExport = newExport
		End Sub

		''' <summary>
		''' Selects export for deletion
		''' </summary>
		Public Sub DeleteSelectedExport()

			If _selectedExport IsNot Nothing Then
				' The export is kept for SaveChangesAsync before it is removed from the list. The
				' selection then moves to the first remaining export, or to Nothing.
				_deletedExports.Add(_selectedExport)
				_exports.Remove(_selectedExport)
				SelectedExport = _exports.FirstOrDefault()
			End If

		End Sub

		''' <summary>
		''' Sets the export definition file for the selected export.
		''' </summary>
		Public Sub SetExportDefinitionFile()
			If _selectedExport Is Nothing OrElse
			   _getFileCommand Is Nothing Then
				Return
			End If

			Try
				' A blank or whitespace result, such as a cancelled dialog, keeps the current
				' path. Assigning through the property raises the change notification.
				Dim definitionFile = _getFileCommand.GetSaveFilePath _
					("LorvaTor Export-Dateien (*.glexport)|*.glexport")

				If Not String.IsNullOrWhiteSpace(definitionFile) Then
					ExportDefinitionFile = definitionFile
				End If
			Catch ex As Exception
				_exceptionHandler?.HandleException("Fehler beim Selektieren der Datei", ex,
				                                   NameOf(SetExportDefinitionFile))
			End Try

		End Sub

		#End Region

		#Region "Private Methods"

		Private Sub SaveChangedAndNewExports()
			If _exports Is Nothing OrElse
			   _exports.Count = 0 Then
				Return
			End If

			' save changed and new exports
			For Each exportItem In _exports
				' Exports without a definition file are skipped. Each remaining export is
				' serialized to JSON and overwrites its file in UTF-8. A failure on one export is
				' reported, and the loop continues with the next.
				If exportItem Is Nothing OrElse
				   String.IsNullOrWhiteSpace(exportItem.DefinitionFile) Then
					Continue For
				End If

				Try
					'serialize the export
					Dim jsonData = Newtonsoft.Json.JsonConvert.SerializeObject(exportItem)

					'write the json string to the definition file
					Using writer = New StreamWriter(exportItem.DefinitionFile, False, Encoding.UTF8)
						writer.Write(jsonData)
						writer.Flush()
						writer.Close()
					End Using

				Catch ex As Exception
					_exceptionHandler?.HandleException($"Fehler beim Speichern des Exports:" &
					                                   $" {exportItem.Name}", ex, NameOf(SaveChangedAndNewExports))
				End Try
			Next
		End Sub

		Private Sub SaveDeletedExports()
			'quick exit, if no export definition was created/deleted
			If _deletedExports Is Nothing OrElse
			   _deletedExports.Count = 0 Then

				Return
			End If

			' delete deleted exports
			For Each exportItem In _deletedExports
				If exportItem Is Nothing OrElse
				   String.IsNullOrWhiteSpace(exportItem.DefinitionFile) Then
					Continue For
				End If

				Try
					' File.Delete does not throw when the file is already gone, so a missing file
					' is not reported as an error.
					File.Delete(exportItem.DefinitionFile)
				Catch ex As Exception
					_exceptionHandler?.HandleException($"Fehler beim Löschen des Exports:" &
					                                   $"{exportItem.Name}", ex, NameOf(SaveDeletedExports))
				End Try

			Next

		End Sub

		#End Region

		#Region "Loading"

		''' <summary>
		''' Loads the available export definitions async
		''' </summary>
		Public Async Function LoadExportsAsync() As Task
			Try
				IsBusy = True
				' The data source is read on a thread-pool task. The Await resumes on the captured
				' context before Exports is assigned, and that assignment selects the first loaded
				' export.
				Dim exportDefinitions = Await Task.Factory.StartNew(Function() _dataSource.GetExportDefinitions())
				Exports = New ObservableCollection(Of Export)(exportDefinitions)

			Catch ex As Exception
				_exceptionHandler?.HandleException("Fehler beim Laden der Exporte", ex,
				                                   NameOf(LoadExportsAsync))
			Finally
				' Finally clears the busy flag even when loading fails and the error has been
				' handled.
				IsBusy = False
			End Try

		End Function

		#End Region

		''' <summary>
		''' Exports the data defined in an export into a file
		''' </summary>
		Public Async Function ExportAsync() _
			As Task

			Try

				' Both a selection and a provider are required. For types without a provider the
				' call returns silently.
				If _selectedExport Is Nothing OrElse
				   _dataProvider Is Nothing Then
					'do nothing
				Else
					' The export runs on a background task with Nothing as the second argument.
					' The success message is raised only if that task finishes without an
					' exception.
					Await Task.Factory.StartNew(Sub() _selectedExport.Export(_dataProvider, Nothing))
					OnReportInfo("Export erfolgreich durchgeführt.")
				End If

			Catch ex As Exception
				_exceptionHandler?.HandleException("Fehler beim Exportieren der Daten", ex, NameOf(ExportAsync))
			End Try

		End Function

		''' <summary>
		''' Deletes the removed export definitions and saves the remaining ones to the data source
		''' </summary>
		Public Async Function SaveChangesAsync() As Task
			Try
				IsBusy = True
				' delete removed exports, then save the remaining ones
				Await Task.Factory.StartNew(Sub()
					                            ' Deletions are sent before saving. The list is
					                            ' cleared only after the delete call returns, so if
					                            ' it throws, the removed exports stay queued for the
					                            ' next save attempt.
					                            _dataSource.DeleteExportDefinitions(_deletedExports)
					                            _deletedExports.Clear()
					                            _dataSource.SaveExportDefinitions(_exports)
				                            End Sub)

				' This is reached only when delete and save both complete. Any exception skips the
				' message and goes to the handler, and IsBusy is still reset in Finally.
				OnReportInfo("Exportdefinitionen erfolgreich gespeichert.")
			Catch ex As Exception
				_exceptionHandler?.HandleException("Fehler beim Speichern der Exports", ex, NameOf(SaveChangesAsync))
			Finally
				IsBusy = False
			End Try

		End Function

	End Class
End Namespace
