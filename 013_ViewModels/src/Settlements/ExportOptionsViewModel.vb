' Presents one set of export options for editing and rebuilds it whenever any option changes. Each
' option setter writes into the current ExportParameter object. OnExportParameterChanged then
' builds a fresh object of the subclass that matches the chosen export format and copies the
' user's values into it. It adapts the delimiters and cost center/unit usage to what that format
' supports, swaps the new object in, marks it changed in the repository and raises notifications
' for every dependent property. The repository supplies the parameter at construction and persists
' it in SaveChanges, while CanSave tracks whether anything changed since then. With no parameter
' loaded, getters return fixed defaults and setters do nothing.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Models.Common
Imports Models.Settlements

Namespace Settlements

  Partial Public Class ExportOptionsViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' The one mandatory dependency: it supplies the parameter, receives MarkAsChanged for each
    ''' rebuilt object and performs the save.
    ''' </summary>
    Private _repository As IExportParameterRepository

    ''' <summary>
    ''' The passed exception handler.
    ''' </summary>
    ''' <remarks>If the ExceptionHandler was omitted by the constructor, nothing will happen if an error occurres.</remarks>
    Private _exceptionHandler As Services.IExceptionHandler
    ''' <summary>
    ''' The passed localization service.
    ''' </summary>
    ''' <remarks>
    ''' The service is optional but must be provided if the message "Error loading data" shall be passed to Services.IExceptionHandler.HandleException().
    ''' If no service is provided Nothing will be passed as message.
    ''' </remarks>
    Private _localizationService As Services.IViewModelStringsService

    ''' <summary>
    ''' The employment ID of the current user.
    ''' </summary>
    Private _userEmploymentId As Guid

    ''' <summary>
    ''' Replaced by a new instance on every rebuild in OnExportParameterChanged, so a reference
    ''' taken earlier will not see later edits.
    ''' </summary>
    Private _exportParameter As ExportParameter

    Private _exportFormats As BindingList(Of NameValuePair(Of ExportParameter.ExportFormatEnum))

    ''' <summary>
    ''' Refilled by GetUseEnums on each rebuild and stays Nothing until a non-Nothing parameter has
    ''' been set.
    ''' </summary>
    Private _CostCenterUseEnums As BindingList(Of NameValuePair(Of ExportParameter.UseEnum))

    ''' <summary>
    ''' Same lifecycle as _CostCenterUseEnums, but driven by the cost unit support flag.
    ''' </summary>
    Private _CostUnitUseEnums As BindingList(Of NameValuePair(Of ExportParameter.UseEnum))

    Private _canSave As Boolean


    ''' <summary>
    ''' Creates a new instance of ExportOptionsViewModel.
    ''' </summary>
    ''' <param name="repository">The repository implementation that will be used to access the data context.</param>
    ''' <param name="userEmploymentId">The employment ID of the current user.</param>
    ''' <param name="exceptionHandler">Optional parameter, the IExceptionHandler implementation of the calling service.</param>
    ''' <param name="localizationService">The optional parameter that implements Services.IViewModelStringsService.</param>
    Public Sub New(repository As IExportParameterRepository,
      userEmploymentId As Guid,
      filteredCompanies As IEnumerable(Of Guid),
      Optional exceptionHandler As Services.IExceptionHandler = Nothing,
      Optional localizationService As Services.IViewModelStringsService = Nothing,
      Optional enumNamesConverter As Services.IEnumNamesService = Nothing,
      Optional getObjectNameCommand As Common.Commands.IGetObjectNameCommand = Nothing,
      Optional getEmploymentsCommand As Commands.ISelectEmploymentsCommand = Nothing,
      Optional getCalculationDataCommand As Commands.IGetEmploymentsCommand = Nothing,
      Optional showSettlementReportCommand As Commands.IShowSettlementReportsCommand = Nothing,
      Optional editWorktimeCommand As Worktimes.Commands.IEditWorktimeCommand = Nothing,
      Optional showWorktimeSalesCommand As Worktimes.Commands.IShowWorktimeSalesCommand = Nothing,
      Optional worktimeStateCommand As Worktimes.Commands.IWorktimeStateCommand = Nothing)

      ' The handler and localization service may be Nothing, so later code reaches them only
      ' through the ?. operator.
      If repository Is Nothing Then
        Throw New ArgumentNullException(NameOf(repository))
      End If

      _repository = repository
      _exceptionHandler = exceptionHandler
      _localizationService = localizationService
      _userEmploymentId = userEmploymentId

      ' The format list does not depend on the loaded parameter, so it can be filled before the
      ' load.
      GetExportFormats()

      ' This goes through the property setter. A non-Nothing result is rebuilt as its
      ' format-specific subclass, the use lists are filled, the repository is told it changed and
      ' CanSave becomes True. If Nothing comes back, Equals with the empty field is True and
      ' nothing runs.
      ExportParameter = _repository.GetExportParameter

      ' Clears the flag raised by the load above, so a freshly opened view starts with saving
      ' disabled.
      CanSave = False

    End Sub

    ''' <summary>
    ''' Pairs every ExportFormatEnum value with its display name from GetExportFormatName.
    ''' </summary>
    Private Sub GetExportFormats()
      ExportFormats = New BindingList(Of NameValuePair(Of ExportParameter.ExportFormatEnum))(
        NameValuePair(Of ExportParameter.ExportFormatEnum).CreateList(
          Function(x) ExportParameter.GetExportFormatName(x)))
    End Sub

    Public Property ExportParameter As ExportParameter
      Get
        Return _exportParameter
      End Get
      Set(ByVal value As ExportParameter)
        ' An equal value is ignored. Otherwise the field ends up holding the rebuilt copy made in
        ' OnExportParameterChanged, not the object passed in.
        If Not Equals(_exportParameter, value) Then
          _exportParameter = value
          OnExportParameterChanged(NameOf(ExportParameter))
          CanSave = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' Recomputed on each read. It has no setter, so OnExportParameterChanged raises its
    ''' notification explicitly.
    ''' </summary>
    Public ReadOnly Property OtherFieldDelimiterVisible As Boolean
      Get
        Return FieldDelimiter = ExportParameter.DelimiterEnum.Other

      End Get
    End Property

    ''' <summary>
    ''' Any exception from the repository propagates to the caller and leaves CanSave True.
    ''' </summary>
    Public Sub SaveChanges()

      _repository.SaveChanges()
      CanSave = False

    End Sub


    Public Property ExportFormats As BindingList(Of NameValuePair(Of ExportParameter.ExportFormatEnum))
      Get
        Return _exportFormats
      End Get
      Set(ByVal value As BindingList(Of NameValuePair(Of ExportParameter.ExportFormatEnum)))
        If Not Equals(_exportFormats, value) Then
          _exportFormats = value
          OnPropertyChanged(NameOf(ExportFormats))
        End If
      End Set
    End Property

    Public Property ExportFormat As ExportParameter.ExportFormatEnum
      Get
        ' Falls back to LohnUndGehalt when no parameter is loaded.
        Return If(_exportParameter?.ExportFormat, ExportParameter.ExportFormatEnum.LohnUndGehalt)
      End Get
      Set(ByVal value As ExportParameter.ExportFormatEnum)
        ' Compares through the getter, so the rebuild runs only for a real change. Writing the new
        ' format into the old object is what makes OnExportParameterChanged pick the matching
        ' subclass.
        If _exportParameter IsNot Nothing AndAlso Not Equals(ExportFormat, value) Then
          _exportParameter.ExportFormat = value
          OnExportParameterChanged(NameOf(ExportFormat))
          CanSave = True
        End If
      End Set
    End Property

    Public ReadOnly Property FieldDelimiters As BindingList(Of NameValuePair(Of ExportParameter.DelimiterEnum))
      Get
        ' A new list is built on each read from the parameter's FieldDelimiters; it is empty when
        ' nothing is loaded. Bound views pick up a new list only through the notification raised
        ' after a rebuild.
        Dim delimiters = If(_exportParameter?.FieldDelimiters, New List(Of ExportParameter.DelimiterEnum))
        Dim list = NameValuePair(Of ExportParameter.DelimiterEnum).CreateList(Function(x) ExportParameter.DelimiterAsString(x), delimiters)
        Return New BindingList(Of NameValuePair(Of ExportParameter.DelimiterEnum))(list)
      End Get
    End Property

    Public Property FieldDelimiter As ExportParameter.DelimiterEnum
      Get
        ' Semicolon is the default when no parameter is loaded.
        Return If(_exportParameter?.FieldDelimiter, ExportParameter.DelimiterEnum.Semicolon)
      End Get
      Set(ByVal value As ExportParameter.DelimiterEnum)
        If _exportParameter IsNot Nothing AndAlso Not Equals(FieldDelimiter, value) Then
          _exportParameter.FieldDelimiter = value
          OnExportParameterChanged(NameOf(FieldDelimiter))
          CanSave = True
        End If
      End Set
    End Property


    Public Property OtherFieldDelimiter As String
      Get
        ' Returns Nothing when no parameter is loaded, otherwise the stored value as a string.
        Return _exportParameter?.OtherFieldDelimiter.ToString
      End Get
      Set(ByVal value As String)
        If _exportParameter IsNot Nothing AndAlso Not Equals(OtherFieldDelimiter, value) Then
          ' Only the first character is kept, so "ab" is stored as "a"; an empty string or Nothing
          ' is stored as Nothing.
          _exportParameter.OtherFieldDelimiter = If(value?.Length > 0, value.Substring(0, 1), Nothing)
          OnExportParameterChanged(NameOf(OtherFieldDelimiter))
          CanSave = True
        End If
      End Set
    End Property

    Public Property DatePartDelimiter As String
      Get
        Return _exportParameter?.DatePartDelimiter.ToString
      End Get
      Set(ByVal value As String)
        If _exportParameter IsNot Nothing AndAlso Not Equals(DatePartDelimiter, value) Then
          ' Same one-character rule as OtherFieldDelimiter.
          _exportParameter.DatePartDelimiter = If(value?.Length > 0, value.Substring(0, 1), Nothing)
          OnExportParameterChanged(NameOf(DatePartDelimiter))
          CanSave = True
        End If
      End Set
    End Property

    Public Property DecimalPointDelimiter As String
      Get
        Return _exportParameter?.DecimalPointDelimiter.ToString
      End Get
      Set(ByVal value As String)
        If _exportParameter IsNot Nothing AndAlso Not Equals(DecimalPointDelimiter, value) Then
          ' Same one-character rule as OtherFieldDelimiter.
          _exportParameter.DecimalPointDelimiter = If(value?.Length > 0, value.Substring(0, 1), Nothing)
          OnExportParameterChanged(NameOf(DecimalPointDelimiter))
          CanSave = True
        End If
      End Set
    End Property

    Public Property RemoveApostrophe As Boolean
      Get
        ' True is the default when no parameter is loaded.
        Return If(_exportParameter?.RemoveApostrophe, True)
      End Get
      Set(ByVal value As Boolean)
        If _exportParameter IsNot Nothing AndAlso Not Equals(RemoveApostrophe, value) Then
          _exportParameter.RemoveApostrophe = value
          OnExportParameterChanged(NameOf(RemoveApostrophe))
          CanSave = True
        End If
      End Set
    End Property

    Public ReadOnly Property TextDelimiters As BindingList(Of NameValuePair(Of ExportParameter.DelimiterEnum))
      Get
        ' Built like FieldDelimiters, but from the parameter's TextDelimiters collection.
        Dim fieldDelimiters = If(_exportParameter?.TextDelimiters, New List(Of ExportParameter.DelimiterEnum))
        Dim list = NameValuePair(Of ExportParameter.DelimiterEnum).CreateList(Function(x) ExportParameter.DelimiterAsString(x), fieldDelimiters)
        Return New BindingList(Of NameValuePair(Of ExportParameter.DelimiterEnum))(list)
      End Get
    End Property

    Public Property TextDelimiter As ExportParameter.DelimiterEnum
      Get
        Return If(_exportParameter?.TextDelimiter, ExportParameter.DelimiterEnum.Semicolon)
      End Get
      Set(ByVal value As ExportParameter.DelimiterEnum)
        If _exportParameter IsNot Nothing AndAlso Not Equals(TextDelimiter, value) Then
          _exportParameter.TextDelimiter = value
          OnExportParameterChanged(NameOf(TextDelimiter))
          CanSave = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' Builds the choices for a cost center or cost unit combo box. When the format supports the
    ''' field, the NotSupported entry is removed so the user cannot select it; otherwise the full
    ''' list is returned, and the field is forced to NotSupported and disabled elsewhere.
    ''' </summary>
    Private Function GetUseEnums(supported As Boolean) As BindingList(Of NameValuePair(Of ExportParameter.UseEnum))

      Dim source As List(Of NameValuePair(Of ExportParameter.UseEnum)) =
        NameValuePair(Of ExportParameter.UseEnum).CreateList(
          Function(x) ExportParameter.GetUseEnumName(x))
      If supported Then
        ' First throws if the list has no NotSupported entry, and that exception is reported
        ' through the catch in OnExportParameterChanged.
        source.Remove(source.Where(Function(x) x.Value = ExportParameter.UseEnum.NotSupported).First)
      End If
      Return New BindingList(Of NameValuePair(Of ExportParameter.UseEnum))(source)
    End Function

    Public ReadOnly Property CostCenterUseEnums As BindingList(Of NameValuePair(Of ExportParameter.UseEnum))
      Get
        Return _CostCenterUseEnums
      End Get
    End Property

    Public Property UseCostCenterId As ExportParameter.UseEnum
      Get
        ' The NotSupported default makes CostCenterIdEnabled False when nothing is loaded.
        Return If(_exportParameter?.UseCostCenterId, ExportParameter.UseEnum.NotSupported)
      End Get
      Set(ByVal value As ExportParameter.UseEnum)
        If _exportParameter IsNot Nothing AndAlso Not Equals(UseCostCenterId, value) Then
          _exportParameter.UseCostCenterId = value
          OnExportParameterChanged(NameOf(UseCostCenterId))
          CanSave = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' Derived on each read; its notification is raised after every rebuild.
    ''' </summary>
    Public ReadOnly Property CostCenterIdEnabled As Boolean
      Get
        Return (UseCostCenterId <> ExportParameter.UseEnum.NotSupported)
      End Get
    End Property

    Public ReadOnly Property CostUnitIdEnabled As Boolean
      Get
        Return (UseCostUnitId <> ExportParameter.UseEnum.NotSupported)
      End Get
    End Property

    Public ReadOnly Property CostUnitUseEnums As BindingList(Of NameValuePair(Of ExportParameter.UseEnum))
      Get
        Return _CostUnitUseEnums
      End Get
    End Property

    Public Property UseCostUnitId As ExportParameter.UseEnum
      Get
        Return If(_exportParameter?.UseCostUnitId, ExportParameter.UseEnum.NotSupported)
      End Get
      Set(ByVal value As ExportParameter.UseEnum)
        If _exportParameter IsNot Nothing AndAlso Not Equals(UseCostUnitId, value) Then
          _exportParameter.UseCostUnitId = value
          OnExportParameterChanged(NameOf(UseCostUnitId))
          CanSave = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when no parameter is loaded.
    ''' </summary>
    Public Property OutputFolder As String
      Get
        Return _exportParameter?.OutputFolder
      End Get
      Set(ByVal value As String)
        If _exportParameter IsNot Nothing AndAlso Not Equals(OutputFolder, value) Then
          _exportParameter.OutputFolder = value
          OnExportParameterChanged(NameOf(OutputFolder))
          CanSave = True
        End If
      End Set
    End Property

    Public Property UseExternalEmployeeIds As Boolean
      Get
        ' False is the default when no parameter is loaded.
        Return If(_exportParameter?.UseExternalEmployeeIds, False)
      End Get
      Set(ByVal value As Boolean)
        If _exportParameter IsNot Nothing AndAlso Not Equals(UseExternalEmployeeIds, value) Then
          _exportParameter.UseExternalEmployeeIds = value
          OnExportParameterChanged(NameOf(UseExternalEmployeeIds))
          CanSave = True
        End If
      End Set
    End Property


    ''' <summary>
    ''' Property whether the viewModel can save the export parameter.
    ''' </summary>
    ''' <value><c>CanSave = False</c> setted on startup and on saving changes. Set to <c>CanSave = true</c> if any export option was changed.</value>
    Public Property CanSave As Boolean
      Get
        Return _canSave
      End Get
      Set(ByVal value As Boolean)
        ' Notifies only on an actual change, so repeated edits do not flood bound views.
        If Not Equals(_canSave, value) Then
          _canSave = value
          OnPropertyChanged(NameOf(CanSave))
        End If
      End Set
    End Property

    ''' <summary>
    ''' Receives the name of the property that triggered the change and raises it last. Every shown
    ''' caller passes the name explicitly with NameOf.
    ''' </summary>
    Private Sub OnExportParameterChanged(<CallerMemberName> Optional propertyName As String = Nothing)
      If _exportParameter IsNot Nothing Then
        Try
          ' The Finally block decrements the counter even when the rebuild fails. Nested entries
          ' caused by the cost setters below increment and decrement it in balanced pairs.
          BusyOperations += 1

          Dim newExportParameter As ExportParameter = Nothing

          ' The subclass is chosen from the format already written into the old object by the
          ' ExportFormat setter.
          Select Case ExportFormat

            Case ExportParameter.ExportFormatEnum.Addison
              newExportParameter = New ExportParameterAddison
            Case ExportParameter.ExportFormatEnum.Lexware
              newExportParameter = New ExportParameterLexware
            Case ExportParameter.ExportFormatEnum.LODAS
              newExportParameter = New ExportParameterLODAS
            Case ExportParameter.ExportFormatEnum.LohnUndGehalt
              newExportParameter = New ExportParameterLohnUndGehalt
            Case ExportParameter.ExportFormatEnum.Sage
              newExportParameter = New ExportParameterSage
          End Select

          'Properties that are present in all export options
          newExportParameter.SettingUID = _exportParameter.SettingUID
          ' Identity fields are copied directly. The remaining values are read through the
          ' getters, which still see the old object.
          newExportParameter.FirmUID = _exportParameter.FirmUID
          newExportParameter.Title = _exportParameter.Title
          newExportParameter.OutputFolder = OutputFolder
          newExportParameter.UseExternalEmployeeIds = UseExternalEmployeeIds

          'Preserve as much user property values as possible by setting the delimiter.
          If Not newExportParameter.FieldDelimiters.Contains(FieldDelimiter) Then
            'The field delimiter differs for the new export format - choose the first supported one.
            newExportParameter.FieldDelimiter = newExportParameter.FieldDelimiters.First
          Else
            ' Keeps the user's choice when the new format allows it. Otherwise, for example when
            ' Other is not among the new format's delimiters, the first allowed delimiter is
            ' taken; an empty list makes First throw into the catch block.
            newExportParameter.FieldDelimiter = FieldDelimiter
          End If

          ' Same one-character rule as the OtherFieldDelimiter setter.
          newExportParameter.OtherFieldDelimiter = If(OtherFieldDelimiter?.Length > 0, OtherFieldDelimiter.Substring(0, 1), Nothing)

          'Preserve as much user property values as possible by setting the delimiter.
          If Not newExportParameter.TextDelimiters.Contains(TextDelimiter) Then
            'The text delimiter differs for the new export format - choose the first supported one.
            newExportParameter.TextDelimiter = newExportParameter.TextDelimiters.First
          Else
            ' Same keep-or-first-allowed rule as for the field delimiter.
            newExportParameter.TextDelimiter = TextDelimiter
          End If

          ' Both values keep only their first character, or become Nothing when empty.
          newExportParameter.DatePartDelimiter = If(DatePartDelimiter?.Length > 0, DatePartDelimiter.Substring(0, 1), Nothing)
          newExportParameter.DecimalPointDelimiter = If(DecimalPointDelimiter?.Length > 0, DecimalPointDelimiter.Substring(0, 1), Nothing)
          newExportParameter.RemoveApostrophe = RemoveApostrophe

          'Check whether cost center or cost unit properties shall be supported. If not they will be forced to No.
          If newExportParameter.CostCenterIdSupported AndAlso UseCostCenterId = ExportParameter.UseEnum.NotSupported Then
            'If the new export format supports cost centers but the current value is NO switch to Constant as default.
            UseCostCenterId = ExportParameter.UseEnum.SupportedUse
          ElseIf Not newExportParameter.CostCenterIdSupported Then
            'If the new export format does not support cost centers set to default NO.
            UseCostCenterId = ExportParameter.UseEnum.NotSupported
          End If

          ' As with the cost center check above, these assignments go through the public setters.
          ' Those setters write into the still-current object and re-enter this method. The nested
          ' pass finds the value already consistent, completes its own rebuild, and this pass then
          ' reads the updated value through the getter.
          If newExportParameter.CostUnitIdSupported AndAlso UseCostUnitId = ExportParameter.UseEnum.NotSupported Then
            'If the new export format supports cost units but the current value is NO switch to Constant as default.
            UseCostUnitId = ExportParameter.UseEnum.SupportedUse
          ElseIf Not newExportParameter.CostUnitIdSupported Then
            'If the new export format does not support cost units set to default NO.
            UseCostUnitId = ExportParameter.UseEnum.NotSupported
          End If

          ' Copied after the adjustments so the new object holds the final values, including any
          ' produced by nested passes.
          newExportParameter.UseCostCenterId = UseCostCenterId
          newExportParameter.UseCostUnitId = UseCostUnitId

          ' From here on every getter reads the new object. A failure before this line leaves the
          ' previous object in place.
          _exportParameter = newExportParameter

          ' The lists follow the new object's support flags, so NotSupported is offered only where
          ' the format lacks the field.
          _CostCenterUseEnums = GetUseEnums(newExportParameter.CostCenterIdSupported)
          _CostUnitUseEnums = GetUseEnums(newExportParameter.CostUnitIdSupported)

          ' The whole object was replaced, so each dependent property is announced, including the
          ' derived visibility and enabled flags.
          OnPropertyChanged(NameOf(ExportFormat))
          OnPropertyChanged(NameOf(OutputFolder))
          OnPropertyChanged(NameOf(UseExternalEmployeeIds))
          OnPropertyChanged(NameOf(FieldDelimiters))
          OnPropertyChanged(NameOf(FieldDelimiter))
          OnPropertyChanged(NameOf(TextDelimiters))
          OnPropertyChanged(NameOf(TextDelimiter))
          OnPropertyChanged(NameOf(OtherFieldDelimiterVisible))
          OnPropertyChanged(NameOf(OtherFieldDelimiter))
          OnPropertyChanged(NameOf(DatePartDelimiter))
          OnPropertyChanged(NameOf(DecimalPointDelimiter))
          OnPropertyChanged(NameOf(RemoveApostrophe))
          OnPropertyChanged(NameOf(UseCostCenterId))
          OnPropertyChanged(NameOf(CostCenterIdEnabled))
          OnPropertyChanged(NameOf(UseCostUnitId))
          OnPropertyChanged(NameOf(CostUnitIdEnabled))

          ' The repository is told about the new instance, because the object it handed out has
          ' been replaced.
          _repository.MarkAsChanged(_exportParameter)
          HasChanges = True

          ' The triggering property is raised last, after all the state it depends on is
          ' consistent.
          OnPropertyChanged(propertyName)
        Catch ex As Exception
          ' The message is Nothing when no localization service was given; nothing is reported
          ' when no handler was given.
          _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, "OnExportParameterChanged")
        Finally
          ' Runs on success and on failure, so BusyOperations returns to its value from before
          ' this call.
          BusyOperations -= 1
        End Try
      End If
    End Sub

  End Class

End Namespace
