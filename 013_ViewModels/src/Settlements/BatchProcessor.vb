Imports Models.Settlements

Namespace Settlements

''' <summary>
''' Output, die der BatchProcessor zurückgibt.
''' Enthält die Ergebnisse für weitere Berechnungen von Settlement-Informationen (z.B. ExportOptions)
''' </summary>
Public Class BatchProcessorOutput

  ''' <summary>
  ''' Geänderte Buchungen
  ''' </summary>
  Public ChangedBookings As List(Of Models.Cashbook.Booking) = New List(Of Models.Cashbook.Booking)

  ''' <summary>
  ''' Neue Buchungen
  ''' </summary>
  Public NewBookings As List(Of Models.Cashbook.Booking) = New List(Of Models.Cashbook.Booking)

  ''' <summary>
  ''' Nicht mehr zu verwendende Buchungen
  ''' </summary>
  Public NullifiedBookings As List(Of Models.Cashbook.Booking) = New List(Of Models.Cashbook.Booking)

  ''' <summary>
  ''' Geänderte ModelResults
  ''' </summary>
  Public ChangedResults As List(Of ModelResult) = New List(Of ModelResult)

  ''' <summary>
  ''' Nicht mehr zu verwendende ModelResults
  ''' </summary>
  Public DeletedResults As List(Of ModelResult) = New List(Of ModelResult)

  ''' <summary>
  ''' Neue ModelResults
  ''' </summary>
  Public NewResults As List(Of ModelResult) = New List(Of ModelResult)

  ''' <summary>
  ''' Neue Settlements/Berechnungen
  ''' </summary>
  Public NewSettlements As List(Of Settlement) = New List(Of Settlement)

End Class

''' <summary>
''' Führt einen Batch aus (als echtes Settlement)
''' </summary>
Public Class BatchProcessor

  ''' <summary>
  ''' Berechnet eine Batch-Settlement ("echtes Settlement")
  ''' </summary>
  ''' <param name="input">Input für die Berechnung</param>
  Public Shared Function RecalculateAll(input As SettlementCalculationInput) As BatchProcessorOutput

    ' The output only collects what changed. Existing results and bookings from the input are also
    ' modified in place, so those changes show both in the input objects and in these lists.
    Dim output As New BatchProcessorOutput()

    ' Alle in dieser Berechnung verwendeten Results (alt und neu)
    Dim usedData As New HashSet(Of Guid)

    ' Alle ausgewerteten Employments
    Dim handledEmployments As New HashSet(Of Guid)

    ' Über alle Assignments/Employments iterieren, die Daten liefern
    For Each employment In input.Employments

      ' This is recorded before the settlement check. Stored results of an employment that now
      ' yields no results are therefore still removed by DeleteUnusedResults.
      handledEmployments.Add(employment.Id)

      ' An employment whose business has no entry in a calendar gets Nothing for that calendar.
      Dim holidays1 As HashSet(Of Date) = If(input.Holidays.Holidays1.ContainsKey(employment.BusinessId), input.Holidays.Holidays1(employment.BusinessId), Nothing)
      Dim holidays2 As HashSet(Of Date) = If(input.Holidays.Holidays2.ContainsKey(employment.BusinessId), input.Holidays.Holidays2(employment.BusinessId), Nothing)

      ' Employment berechnen
      Dim modelResults = Calculation.SettlementCalculator.CalculateResult(input.Batch, employment, holidays1, holidays2, input.SurchargeGroups)

      ' Settlement abfragen oder neu anlegen (darf nur angelegt werden, wenn es auch Daten gibt)
      Dim settlement As Settlement = GetOrCreateSettlement(input, employment, modelResults.Count, output)

      ' Ist ein Settlement geliefert worden, dann weitermachen. Andernfalls gab es keine Daten für den Mitarbeiter
      If settlement IsNot Nothing Then

        ' An existing settlement has its absences, bookings, compensations and worktimes replaced
        ' by the current ones of the employment.
        SetEmploymentInformation(employment, settlement)

        ' usedData is shared by all employments. DeleteUnusedResults relies on it holding every
        ' result id that is kept in this run.
        ProcessRecalculatedData(modelResults, settlement, input, usedData, output)

      End If

    Next

    ' Alle Daten löschen, die zwar noch im Batch aber nicht mehr in der Rückgabe vorhanden sind.
    DeleteUnusedResults(usedData, input, handledEmployments, output)

    Return output

  End Function

  ''' <summary>
  ''' Holt/Erstellt ein Settlement
  ''' </summary>
  ''' <param name="input">Input</param>
  ''' <param name="employment">Employment</param>
  ''' <param name="dataCount">Anzahl Datensätze, mit denen das Settlement gefüllt wird</param>
  ''' <param name="output">Output</param>
  ''' <returns>Settlement oder Nothing, wenn kein Settlement benötigt wird</returns>
  Private Shared Function GetOrCreateSettlement(input As SettlementCalculationInput, employment As Employment, dataCount As Integer, output As BatchProcessorOutput) As Settlement

    ' An existing settlement is returned even when no results were produced. It is kept and ends
    ' up with AppliedModels = 0.
    For Each batchSettlement In input.BatchSettlements
      If batchSettlement.EmploymentId = employment.Id Then
        Return batchSettlement
      End If
    Next

    ' Nur neue Settlement anlegen, wenn auch Daten vorhanden sind
    If dataCount = 0 Then Return Nothing

    ' A new settlement is only created when there is at least one result.
    Dim settlement As Settlement = GetNewSettlement(input.Batch, employment)
    output.NewSettlements.Add(settlement)
    Return settlement

  End Function

  ''' <summary>
  ''' Erstellt ein neues Settlement (noch ohne Daten vorher)
  ''' </summary>
  ''' <param name="batch">Batch, an dem es hängt und dessen Zeitraum es abdeckt</param>
  ''' <param name="employment">Employment, für das es gebildet wird</param>
  ''' <returns>Neues Settlement</returns>
  Friend Shared Function GetNewSettlement(batch As Batch, employment As Employment) As Settlement

    ' Each call creates a new Id. The lists are taken from the employment as they are at this
    ' moment.
    Return New Settlement() With {
      .Absences = employment.Absences,
      .BatchId = batch.Id,
      .FirstDay = batch.IntervalStart,
      .LastDay = batch.IntervalEnd,
      .Bookings = employment.Bookings,
      .BusinessCostUnitId = employment.BusinessCostUnitId,
      .BusinessName = employment.BusinessName,
      .CompanyCostUnitId = employment.CompanyCostUnitId,
      .Compensations = employment.Compensations,
      .CostcenterNumber = employment.CostcenterNumber,
      .EmployeeCategory = employment.Category,
      .EmployeeFirstName = employment.FirstName,
      .EmployeeGender = employment.Gender,
      .EmployeeId = employment.EmployeeId,
      .EmployeeExternalId = employment.EmployeeExternalId,
      .EmployeeLastName = employment.LastName,
      .EmploymentGroupName = employment.GroupName,
      .BusinessColor = employment.BusinessColor,
      .BusinessId = employment.BusinessId,
      .BusinessShortname = employment.BusinessShortname,
      .DepartmentColor = employment.DepartmentColor,
      .DepartmentName = employment.DepartmentName,
      .DepartmentShortname = employment.DepartmentShortname,
      .EmploymentId = employment.Id,
      .Id = Guid.NewGuid(),
      .Worktimes = employment.Worktimes
    }

  End Function

  ''' <summary>
  ''' Setzt die von der Berechnung zurückgegebenen Informationen für das Settlement
  ''' </summary>
  ''' <param name="employment">Employment</param>
  ''' <param name="settlement">Settlement</param>
  Private Shared Sub SetEmploymentInformation(employment As Employment, settlement As Settlement)

    settlement.Absences = employment.Absences
    settlement.Bookings = employment.Bookings
    settlement.Compensations = employment.Compensations
    settlement.Worktimes = employment.Worktimes

  End Sub

  ''' <summary>
  ''' Verarbeitet neu berechnete Daten (verknüpft alte und neue, legt Buchungen an oder aktualisiert alte, usw.)
  ''' </summary>
  ''' <param name="data">Neu berechnete Daten</param>
  ''' <param name="settlement">Settlement</param>
  ''' <param name="input">Input der Berechnung</param>
  ''' <param name="usedData">Bei diesem Arbeitsschritt verwendete Daten</param>
  ''' <param name="output">Output</param>
  Private Shared Sub ProcessRecalculatedData(data As IList(Of ModelResult), settlement As Settlement, input As SettlementCalculationInput, usedData As HashSet(Of Guid), output As BatchProcessorOutput)

    For Each result In data

      ' A stored result is matched by employment, model, cost center and cost unit. The first
      ' match wins.
      Dim existingModelResult As ModelResult = GetExistingModelResult(input.BatchResults, result)

      If existingModelResult IsNot Nothing Then

        ' Existierenden Eintrag aktualisieren
        UpdateExistingResult(result, existingModelResult)

        ' This runs after the update so that the booking takes the new FactoredValue.
        HandleExportOption(existingModelResult, input, output)

        ' The stored result id is kept, not the id of the freshly computed result. The stored row
        ' and its booking link stay valid.
        usedData.Add(existingModelResult.ResultId)

        output.ChangedResults.Add(existingModelResult)

      Else

        ' Neuen Eintrag hinzufügen
        output.NewResults.Add(result)

        usedData.Add(result.ResultId)

        ' The new booking takes result.ResultId as its SettlementId, so this id must be final
        ' before this call.
        HandleExportOption(result, input, output)

      End If

    Next

    ' The count includes results that were matched to stored ones.
    settlement.AppliedModels = data.Count

  End Sub

  ''' <summary>
  ''' Aktualisiert die Werte, die sich ändern können/dürfen
  ''' </summary>
  ''' <param name="result">Neuer Wert</param>
  ''' <param name="oldData">Alter Wert</param>
  Private Shared Sub UpdateExistingResult(result As ModelResult, oldData As ModelResult)

    ' Local time is stored, not UTC.
    oldData.CalculatedAt = DateTime.Now

    ' Only these fields are overwritten. The matching keys and ResultId stay the same.
    oldData.Factor = result.Factor
    oldData.FactoredValue = result.FactoredValue
    oldData.UsedAbsences = result.UsedAbsences
    oldData.UsedBookings = result.UsedBookings
    oldData.UsedWorktimes = result.UsedWorktimes
    oldData.UsedPerformances = result.UsedPerformances
    oldData.UsedSettlementSources = result.UsedSettlementSources
    oldData.Value = result.Value

  End Sub

  ''' <summary>
  ''' Prüft, ob bereits ein Datensatz für das übergebene Result existiert
  ''' </summary>
  ''' <param name="existing">Bestehende Results</param>
  ''' <param name="result">Result, das geprüft werden soll</param>
  ''' <returns>Das existierende Result</returns>
  Private Shared Function GetExistingModelResult(existing As IEnumerable(Of ModelResult), result As ModelResult) As ModelResult

    For Each existingData In existing

      ' Nothing and an empty cost unit count as equal. The comparison is ordinal and
      ' case-sensitive.
      If existingData.EmploymentId = result.EmploymentId AndAlso
         existingData.ModelId = result.ModelId AndAlso
         existingData.CostcenterId = result.CostcenterId Then

        ' Bei Kostenstellen kann die letzte Berechnung die eine Kostenstelle x und der Batch die Kostenstellen x und y verwendet haben
        If String.Equals(If(existingData.CostUnitId, String.Empty), If(result.CostUnitId, String.Empty)) Then

          Return existingData

        End If

      End If

    Next

    ' Nothing means the result is treated as new.
    Return Nothing

  End Function

  ''' <summary>
  ''' Handelt die Buchungen abhängig von den übergebenen Optionen ab, wenn sie angelegt, aktualisiert oder storniert werden müssen
  ''' </summary>
  ''' <param name="result">Zu verknüpfendes Results-Objekt</param>
  ''' <param name="input">Input gegen Datenbank</param>
  ''' <param name="output">Output für die entstehenden Daten</param>
  Private Shared Sub HandleExportOption(result As ModelResult, input As SettlementCalculationInput, output As BatchProcessorOutput)

    Dim export As ModelExportOptions = Nothing
    Dim batch = input.Batch

    ' A booking is kept only when the model exports to a booking with both accounts set. In every
    ' other case an existing booking is nullified, including when no export option exists.
    If Not input.ExportOptionsByModel.TryGetValue(result.ModelId, export) OrElse
       export.Target <> HumanResourcesEnums.Settlements.ModelTargets.Buchung OrElse
       Not export.AccountId.HasValue OrElse
       Not export.MoneyAccountId.HasValue Then

      NullifyBookingIfExists(result, input, output)
      Return

    End If

    Dim booking As Models.Cashbook.Booking = Nothing

    ' The dictionary is keyed by ResultId. A booking made in an earlier run for the same result is
    ' reused instead of duplicated.
    If input.BatchBookingsByResult.TryGetValue(result.ResultId, booking) Then

      UpdateBookingValues(result, export, batch, booking)

      output.ChangedBookings.Add(booking)

    Else

      booking = New Models.Cashbook.Booking() With {
        .BookingUID = Guid.NewGuid,
        .SettlementBatchId = batch.Id,
        .SettlementId = result.ResultId
      }

      UpdateBookingValues(result, export, batch, booking)

      ' Adding the booking to the input dictionary makes later calls for the same ResultId update
      ' it instead of creating a second one.
      input.BatchBookingsByResult.Add(result.ResultId, booking)

      output.NewBookings.Add(booking)

    End If

  End Sub

  ''' <summary>
  ''' Aktualisiert die Integrität der Buchungen (Nach einer möglichen Änderung an den Einstellungen)
  ''' </summary>
  ''' <param name="result">Result</param>
  ''' <param name="export">Neue Eigenschaften der Export-Option</param>
  ''' <param name="batch">Batch</param>
  ''' <param name="booking">Buchung</param>
  Private Shared Sub UpdateBookingValues(result As ModelResult, export As ModelExportOptions, batch As Batch, booking As Models.Cashbook.Booking)

    booking.AccountUID = export.AccountId.Value
    booking.MoneyAccountUID = export.MoneyAccountId.Value

    booking.Note = export.BookingNote
    booking.BookingText = export.BookingText

    ' Every booking date option other than the start option uses the end of the batch interval.
    booking.Day = If(export.BookingDate = HumanResourcesEnums.Settlements.ModelBookingDate.ModelBerechnungStart, batch.IntervalStart, batch.IntervalEnd)

    booking.EmploymentUID = result.EmploymentId
    ' The booking takes the factored value, not the raw Value.
    booking.RealValue = result.FactoredValue

  End Sub

  ''' <summary>
  ''' Storniert eine Buchung (falls vorhanden)
  ''' </summary>
  ''' <param name="result">Results-Datensatz</param>
  ''' <param name="input">Input</param>
  ''' <param name="output">Output</param>
  Private Shared Sub NullifyBookingIfExists(result As ModelResult, input As SettlementCalculationInput, output As BatchProcessorOutput)

    Dim bookingValue As Models.Cashbook.Booking = Nothing

    If input.BatchBookingsByResult.TryGetValue(result.ResultId, bookingValue) Then

      ' The booking is not deleted. It is detached from batch and result and its amounts are
      ' zeroed, so it stays in the cashbook with no value.
      bookingValue.SettlementBatchId = Nothing
      bookingValue.SettlementId = Nothing

      bookingValue.RealValue = 0
      bookingValue.Expenses = 0
      bookingValue.ExpensesNetto = 0
      bookingValue.Income = 0
      bookingValue.IncomeNetto = 0

      output.NullifiedBookings.Add(bookingValue)

    End If

  End Sub

  ''' <summary>
  ''' Löscht, was in diesem Batch nicht mehr gebraucht wurde
  ''' </summary>
  ''' <param name="usedOldData">Für diesen Arbeitsgang verwendete Alt-Daten</param>
  ''' <param name="input">Input</param>
  ''' <param name="handledEmploymentIds">Bearbeitete Employments</param>
  ''' <param name="output">Output</param>
  Private Shared Sub DeleteUnusedResults(usedOldData As IEnumerable(Of Guid), input As SettlementCalculationInput, handledEmploymentIds As IEnumerable(Of Guid), output As BatchProcessorOutput)

    ' Only results of employments handled in this run are removed. Results of employments missing
    ' from input.Employments are left untouched.
    For Each batchResult In input.BatchResults
      If handledEmploymentIds.Contains(batchResult.EmploymentId) AndAlso
         Not usedOldData.Contains(batchResult.ResultId) Then
        ' Ergebnis, das im aktuellen Zustand nicht mehr berechnet wurde
        output.DeletedResults.Add(batchResult)
        ' The booking of a removed result is nullified so that no booking stays linked to it.
        NullifyBookingIfExists(batchResult, input, output)
      End If
    Next

  End Sub

End Class

End Namespace
