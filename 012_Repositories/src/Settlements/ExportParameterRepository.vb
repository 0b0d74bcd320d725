' Keeps pending edits to export-parameter settings in memory and writes them to the database in
' one batch. Add, MarkAsChanged and Delete sort each item by its SettingUID into three pending
' sets: new, changed and deleted. GetExportParameter looks in the pending changes, then the
' pending additions, then the database rows merged with the pending sets. If nothing matches, it
' queues a default as new. SaveChanges applies all three sets to one context, commits, and then
' empties them.
Imports System.Data.Entity
Imports Models.Settlements
Imports Lorvator.DataModels.HumanResources

Namespace Settlements


    Public Class ExportParameterRepository
        Implements IExportParameterRepository

        ''' <summary>
        ''' Called for every database access; each context it returns is disposed after use.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        Private _toExportParameter As ToExportParameterDelegate
        Private _toSetting As ToSettingDelegate
        ''' <summary>
        ''' Not checked in the constructor, so any Guid, including Guid.Empty, is accepted and used
        ''' as the lookup key.
        ''' </summary>
        Private _FirmUID As System.Guid
        ''' <summary>
        ''' Pending sets for changed and new models; lookups match on SettingUID through Where, not
        ''' on HashSet equality.
        ''' </summary>
        Private _changedExportParameters As New HashSet(Of ExportParameter)
        ''' <summary>
        ''' Holds SettingUIDs rather than models.
        ''' </summary>
        Private _deletedExportParameters As New HashSet(Of Guid)
        Private _newExportParameters As New HashSet(Of ExportParameter)

        Sub New(contextFactory As Func(Of Entities), toExportParameter As ToExportParameterDelegate, toSetting As ToSettingDelegate, firmUID As Guid)

            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            If toExportParameter Is Nothing Then Throw New ArgumentNullException(NameOf(toExportParameter))
            If toSetting Is Nothing Then Throw New ArgumentNullException(NameOf(toSetting))

            _contextFactory = contextFactory
            _toExportParameter = toExportParameter
            _toSetting = toSetting
            _FirmUID = firmUID

        End Sub

        Public ReadOnly Property FirmUID As Guid
            Get
                Return _FirmUID
            End Get
        End Property

        ''' <summary>
        ''' Adding twice with the same SettingUID keeps only the latest object; the changed and
        ''' deleted sets are left untouched.
        ''' </summary>
        Public Sub Add(exportParameter As ExportParameter) Implements IExportParameterRepository.Add

            If exportParameter Is Nothing Then Exit Sub

            Dim _entity As ExportParameter

            '## Remove entry of new ##
            _entity = _newExportParameters.Where(Function(x) x.SettingUID = exportParameter.SettingUID).FirstOrDefault
            If _entity IsNot Nothing Then _newExportParameters.Remove(_entity)

            '## Add to newly ##
            _newExportParameters.Add(exportParameter)

        End Sub

        Public Sub Delete(exportParameter As ExportParameter) Implements IExportParameterRepository.Delete

            If exportParameter Is Nothing Then Exit Sub
            ' Deleting a UID that is already queued for deletion does nothing.
            If _deletedExportParameters.Contains(exportParameter.SettingUID) Then Exit Sub

            Dim _entity As ExportParameter

            '## Remove item from newly ##
            _entity = _newExportParameters.Where(Function(x) x.SettingUID = exportParameter.SettingUID).FirstOrDefault
            ' An item that is only pending as new never reached the database, so dropping it is
            ' enough; otherwise its UID is queued for a database delete.
            If _entity IsNot Nothing Then
                _newExportParameters.Remove(_entity)
            Else
                _deletedExportParameters.Add(exportParameter.SettingUID)
            End If

            '## Remove from changed ##
            _entity = _changedExportParameters.Where(Function(x) x.SettingUID = exportParameter.SettingUID).FirstOrDefault
            ' Any pending update is discarded because the row is going away.
            If _entity IsNot Nothing Then
                _changedExportParameters.Remove(_entity)
            End If

        End Sub

        Public Sub MarkAsChanged(exportParameter As ExportParameter) Implements IExportParameterRepository.MarkAsChanged

            If exportParameter Is Nothing Then Exit Sub

            Dim _entity As ExportParameter

            '## If item is newly mark as changed ##
            _entity = _newExportParameters.Where(Function(x) x.SettingUID = exportParameter.SettingUID).FirstOrDefault
            ' A still-new item is swapped in place so the later insert carries the latest values;
            ' no update is queued.
            If _entity IsNot Nothing Then
                _newExportParameters.Remove(_entity)
                _newExportParameters.Add(exportParameter)
                Exit Sub
            End If

            '## Update entry in changed ##
            _entity = _changedExportParameters.Where(Function(x) x.SettingUID = exportParameter.SettingUID).FirstOrDefault
            ' Replaces an earlier pending change for the same SettingUID, so only the last version
            ' is written.
            If _entity IsNot Nothing Then
                _changedExportParameters.Remove(_entity)
            End If
            _changedExportParameters.Add(exportParameter)

        End Sub

        ''' <summary>
        ''' Order matters: local changes win over local additions, which win over the database.
        ''' Example: after a default has been queued, the next call returns it from the new set
        ''' without opening a context.
        ''' </summary>
        Public Function GetExportParameter() As ExportParameter Implements IExportParameterRepository.GetExportParameter

            '## Check locale changes ##
            Dim exportParameter = _changedExportParameters.Where(Function(x) x.FirmUID = FirmUID).FirstOrDefault
            If exportParameter IsNot Nothing Then Return exportParameter

            '## Check locale addings ##
            exportParameter = _newExportParameters.Where(Function(x) x.FirmUID = FirmUID).FirstOrDefault
            If exportParameter IsNot Nothing Then Return exportParameter

            '## Check database ##
            Using _context = _contextFactory.Invoke
                ' Goes through GetExportParameters, so rows that are pending deletion are hidden
                ' and pending versions replace their stored rows.
                exportParameter = GetExportParameters(_context).Where(Function(x) x.FirmUID = FirmUID).FirstOrDefault
            End Using

            '## Use default value ##
            If exportParameter Is Nothing Then
                ' Queued as new so that the next SaveChanges inserts it.
                exportParameter = ExportParameter.GetDefaultExportParameter(FirmUID)
                _newExportParameters.Add(exportParameter)
            End If

            Return exportParameter

        End Function

        ''' <summary>
        ''' Returns database settings merged with the pending state, excluding deleted UIDs.
        ''' </summary>
        Private Function GetExportParameters(context As Entities) As List(Of ExportParameter)

            '# Get modified and deleted SettingUIDs #
            Dim _FilterUIDs = _changedExportParameters.Select(Function(x) x.SettingUID).Union(_deletedExportParameters)

            '# Get settings from database #
            Dim _settings As List(Of ExportParameter) = context.EinstellungenSet.Where(Function(x) x.LinkTyp = 40).ToList _
                                                        .Select(Function(x) New With {.Settings = x, .ExportParameter = _toExportParameter.Invoke(x)}).Where(Function(x) Not _FilterUIDs.Contains(x.ExportParameter.SettingUID)) _
                                                        .Select(Function(x) x.ExportParameter).ToList

            '# Add modified and new entrys #
            Dim _exportParameters = _changedExportParameters.Union(_newExportParameters).Where(Function(x) Not _deletedExportParameters.Contains(x.SettingUID))
            ' Changed and new models are appended unless their UID is queued for deletion.
            _settings.AddRange(_exportParameters)

            Return _settings

        End Function

        Public Sub ClearChanges() Implements IExportParameterRepository.ClearChanges

            _changedExportParameters.Clear()
            _deletedExportParameters.Clear()
            _newExportParameters.Clear()

        End Sub

        Public Sub SaveChanges() Implements IExportParameterRepository.SaveChanges

            Using _context = _contextFactory.Invoke
                ' All three steps share one context, so a single SaveChanges call commits them
                ' together.
                If _changedExportParameters.Count > 0 Then SaveChangedExportParameteres(_context)
                If _deletedExportParameters.Count > 0 Then SaveDeletedExportParameteres(_context)
                If _newExportParameters.Count > 0 Then SaveNewExportParameteres(_context)
                _context.SaveChanges()
                ' Reached only if the commit did not throw; after a failure the pending sets stay
                ' intact for a retry.
                ClearChanges()
            End Using

        End Sub

        Private Sub SaveChangedExportParameteres(context As Entities)

            '# Get entrys to be saved #
            Dim _UIDs = _changedExportParameters.Select(Function(x) x.SettingUID)
            ' Loads the stored rows for every changed UID, keyed by EinstellungUID.
            Dim _entitys = context.EinstellungenSet.Where(Function(x) _UIDs.Contains(x.EinstellungUID)).ToDictionary(Function(x) x.EinstellungUID, Function(x) x)

            '# Apply changes #
            For Each _model In _changedExportParameters
                Dim _entity As Einstellungen = Nothing
                ' A changed model with no stored row is skipped without error.
                If _entitys.TryGetValue(_model.SettingUID, _entity) Then
                    ' Only the serialized value is rewritten; the link fields stay as stored.
                    _entity.Wert = _toSetting.Invoke(_model)
                End If
            Next

        End Sub

        Private Sub SaveDeletedExportParameteres(context As Entities)
            context.EinstellungenSet.RemoveRange(context.EinstellungenSet.Where(Function(x) _deletedExportParameters.Contains(x.EinstellungUID)).ToList)
            ' User rows whose StandardRibbonOfficeUID points at a deleted setting get that
            ' reference cleared.
            For Each _entity In context.FST_BenutzerSet.Where(Function(x) x.StandardRibbonOfficeUID IsNot Nothing AndAlso _deletedExportParameters.Contains(x.StandardRibbonOfficeUID.Value))
                _entity.StandardRibbonOfficeUID = Nothing
            Next
        End Sub

        Private Sub SaveNewExportParameteres(context As Entities)
            ' The Select is lazy and is enumerated by AddRange; each new row is linked to the
            ' model's FirmUID and stores the serialized value.
            Dim _entitys = _newExportParameters.Select(Function(x) New Einstellungen With {.EinstellungUID = x.SettingUID, .LinkTyp = 40, .LinkUID = x.FirmUID, .Wert = _toSetting.Invoke(x)})
            context.EinstellungenSet.AddRange(_entitys)
        End Sub

        ''' <summary>
        ''' Conversions between a stored settings row and the model, supplied through the
        ''' constructor.
        ''' </summary>
        Public Delegate Function ToExportParameterDelegate(settings As Einstellungen) As ExportParameter
        Public Delegate Function ToSettingDelegate(exportParameter As ExportParameter) As String

    End Class

End Namespace
