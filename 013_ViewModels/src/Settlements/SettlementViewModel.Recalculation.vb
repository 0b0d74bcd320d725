' Lets the user set the state of the selected day's worktime and recalculate settlements for one
' employment or for all of them. Each operation raises BusyOperations and lowers it again in a
' Finally block, so the counter stays balanced even when a step throws. Setting a state runs the
' command on a background task and then refreshes that worktime. Recalculation loads batch input
' for the given employment ids, recalculates it and marks unsaved changes. It refreshes the views
' that depend on the selection only if the selection is unchanged after the awaits. Exceptions go
' to the exception handler instead of propagating to the caller.
Imports Models.Settlements
Imports Models.Cashbook
Imports ExportService
Imports SharedTranslations
Imports Models.FileStorage
Imports ClosedXML.Excel
Imports Models.Enums
Imports DevExpress.XtraRichEdit.Model
Imports Models.Transactions

Namespace Settlements
    Partial Public Class SettlementViewModel
        Inherits ViewModelBase

#Region "Worktime State"

        Public Async Function SetWorktimeStateAsync() As Task

            If Not CanSetWorktimeState Then Return

            Dim state = _worktimeStateCommand.GetState
            If state Is Nothing Then Return

            Try
                BusyOperations += 1

                ' The id is read before the awaits, so the update still targets the original
                ' worktime if the selected day changes meanwhile.
                Dim timeId As Guid = _selectedDayData.TimeId

                Await Task.Run(Sub() _worktimeStateCommand.SetState(timeId, state.Value))

                Await UpdateWorktimeAsync(timeId)

            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorSettingTaskState, ex, NameOf(SetWorktimeStateAsync))
            Finally
                BusyOperations -= 1
            End Try

        End Function

#End Region

#Region "ReCalculation"

        Public Async Function RecalculateSelectedSettlementAsync() As Task
            If CanRecalculateSettlement Then
                Await RecalculateAllSettlementsAsync({_selectedSettlement.EmploymentId})
            End If
        End Function

        Public Async Function RecalculateAllSettlementsAsync() As Task
            If CanRecalculateAllSettlements Then
                Await RecalculateAllSettlementsAsync((From x In _settlements Select x.EmploymentId))
            End If
        End Function

        Public Async Function RecalculateAllSettlementsAsync(employmentIds As IEnumerable(Of Guid)) As Task
            ' Nothing happens for a null or empty id list, or while a recalculation is already
            ' running.
            If employmentIds Is Nothing OrElse employmentIds.Count = 0 OrElse _isRecalculating Then Return

            OnRecalculationStateChanged(True)

            Try
                BusyOperations += 1

                ' Selection snapshots are compared after the await to skip refreshing details for
                ' a settlement or batch the user has since left.
                Dim settlementBatch = _selectedBatch
                Dim selSettlement = _selectedSettlement

                Dim data As SettlementCalculationInput = Await GetBatchCalculationData(employmentIds)

                RecalculateAll(data)
                HasChanges = True
                OnPropertyChanged(NameOf(CanSaveChanges))

                If Equals(_selectedSettlement, selSettlement) Then
                    SetModelResults()
                    SetEmploymentDayData()
                End If

                If Equals(_selectedBatch, settlementBatch) Then
                    Await RecalculateSummaries()
                End If

            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(RecalculateAllSettlementsAsync))
            Finally
                ' Clearing the recalculation state here ensures it is reset on failure too.
                OnRecalculationStateChanged(False)
                BusyOperations -= 1
            End Try
        End Function

#End Region

    End Class
End Namespace
