Imports Models.Settlements

Namespace Settlements.Calculation

  ''' <summary>
  ''' Berechnet die Abrechnungsdaten aus Abrechnungsmodell-Zuweisungen
  ''' </summary>
  Public Class SettlementSourcesCalculator

    ''' <summary>
    ''' Calculates an assignment and returns the sum with all sources
    ''' </summary>
    ''' <param name="batch">Batch for that the calculation will be done</param>
    ''' <param name="model">Assignment for that the SettlementModel will be used</param>
    ''' <param name="employment">Employment, that will be calculated</param>
    ''' <returns>Tuple with sum and list of sources</returns>
    Public Shared Function Calculate(batch As Batch, model As SettlementModel, employment As Employment) As (value As Decimal, settlementSources As IList(Of SettlementSourceResult))

      Dim sum As Decimal = 0D

      Dim sources As New List(Of SettlementSourceResult)(employment.SettlementSources.Count)

      ' Zu betrachtende Zeitspanne/Abrechnungsmonate für die Datumsgrenzwerte
      Dim sourcesConsiderationStart As Date = batch.IntervalStart.AddMonths(-Math.Abs(model.SourceFrom))
      ' Both offsets count as month numbers and always shift backwards, whatever their sign.
      ' Example: interval 1 to 31 March, SourceFrom 2, SourceUntil 1 gives 1 January to 28 or 29
      ' February.
      Dim sourcesConsiderationEnd As Date = batch.IntervalEnd.AddMonths(-Math.Abs(model.SourceUntil))

      Dim valueType As HumanResourcesEnums.AbrechnungsmodellWerteTypen = model.ValueType

      For Each source In employment.SettlementSources

        ' Both bounds are inclusive and are checked against the source's BatchStart only. The
        ' source model must also be listed in ValidSourceModelIds.
        If Not IsSourceConsiderable(model, source, sourcesConsiderationStart, sourcesConsiderationEnd) Then Continue For

        ' Only SollStunden and Saldo give a value. For other value types every source yields 0, so
        ' the sum is 0 and the list is empty.
        Dim valueSum As Decimal = GetValue(valueType, source)

        ' Sources worth 0 are left out of the list.
        If valueSum = 0 Then Continue For

        sum += valueSum

        sources.Add(GetSourceResult(source, valueSum))

      Next

      Return (sum, sources)

    End Function

    ''' <summary>
    ''' Prüft, ob die Quelle herangezogen werden soll
    ''' </summary>
    ''' <param name="model">Zuweisung, die berechnet wird</param>
    ''' <param name="source">SettlementSource</param>
    ''' <param name="considerationStart">Zu berücksichtigender Start mit Offset</param>
    ''' <param name="considerationEnd">Zu berücksichtigendes Ende mit Offset</param>
    ''' <returns>True, wenn die Quelle herangezogen werden soll</returns>
    Private Shared Function IsSourceConsiderable(model As SettlementModel, source As SettlementSource, ByRef considerationStart As Date, ByRef considerationEnd As Date) As Boolean

      Return source.BatchStart >= considerationStart AndAlso source.BatchStart <= considerationEnd AndAlso model.ValidSourceModelIds.Contains(source.ModelId)

    End Function

    ''' <summary>
    ''' Holt den Wert die Quelle
    ''' </summary>
    ''' <param name="type">Wert-Typ</param>
    ''' <param name="source">Datenquelle</param>
    ''' <returns>Wert</returns>
    Private Shared Function GetValue(ByRef type As HumanResourcesEnums.AbrechnungsmodellWerteTypen, source As SettlementSource) As Decimal

      Select Case type

        Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.SollStunden, HumanResourcesEnums.AbrechnungsmodellWerteTypen.Saldo
          Return source.Value

        Case Else
          Return 0

      End Select

    End Function

    ''' <summary>
    ''' Value and FactoredValue get the same number. No factor is applied to sources.
    ''' </summary>
    Private Shared Function GetSourceResult(source As SettlementSource, ByRef value As Decimal) As SettlementSourceResult

      Return New SettlementSourceResult() With {
        .BatchName = source.BatchName,
        .FactoredValue = value,
        .SettlementId = source.Id,
        .SourceModelColor = source.ModelColor,
        .SourceModelId = source.ModelId,
        .SourceModelName = source.ModelName,
        .Value = value
      }

    End Function

  End Class

End Namespace
