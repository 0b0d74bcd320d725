Imports Models.Settlements

Namespace Settlements.Calculation

  ''' <summary>
  ''' Basis-Klasse für Calculators
  ''' </summary>
  Friend MustInherit Class EntityCalculator

    ''' <summary>
    ''' Ermittelt die betrachteten Zeiten
    ''' </summary>
    ''' <param name="start">Beginn</param>
    ''' <param name="end">Ende</param>
    ''' <param name="model">Zuordnendes Modell</param>
    ''' <param name="calculationGroup">Berechnungsgruppe</param>
    ''' <param name="holidays1">Feiertagskalender 1</param>
    ''' <param name="holidays2">Feiertagskalender 2</param>
    ''' <returns>Betrachtungszeitbereich</returns>
    Protected Shared Function GetTimeRanges(start As Date, [end] As Date, model As SettlementModel, calculationGroup As IList(Of ModelAssignment), holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date)) As IEnumerable(Of TimeRange)

      ' With a calculation group, time already covered by the group's models is cut out of this
      ' model's ranges.
      Dim ranges As IEnumerable(Of TimeRange) = model.GetValidTimeRanges(start, [end], holidays1, holidays2)

      ' Liegt keine Berechnungsgruppe vor, können die Zeiten ermittelt werden. Andernfalls müssen die Zeiten auch geprüft werden
      If calculationGroup Is Nothing OrElse calculationGroup.Count = 0 Then Return ranges

      ' Bereiche abziehen, falls vorhanden
      For m As Integer = 0 To calculationGroup.Count - 1

        Dim previousModel As ModelAssignment = calculationGroup(m)
        Dim previousSettlementModel As SettlementModel = previousModel.Model

        ' A group model only cuts time when both its assignment and its settlement model cover the
        ' span.
        If previousModel.IsTimeSpanInModel(start, [end]) AndAlso previousSettlementModel.IsTimespanInModel(start, [end], holidays1, holidays2) Then

          Dim previousTimeRanges As IList(Of TimeRange) = previousSettlementModel.GetValidTimeRanges(start, [end], holidays1, holidays2)

          For t As Integer = 0 To previousTimeRanges.Count - 1
            ' Cuts accumulate over all previous ranges. One range can split into several pieces.
            ranges = GetCuttedRanges(ranges, previousTimeRanges(t))
          Next

        End If

      Next

      Return ranges

    End Function

    ''' <summary>
    ''' Kürzt Zeiträume, die bereits von Grundlagen von anderen Buchungen diese Typs abgeschöpft wurden
    ''' </summary>
    ''' <param name="current">Aktuelle Zeiträume</param>
    ''' <param name="previous">Aktueller Zeitraum</param>
    ''' <returns>Um die bestehenden gekürzter Zeitraum</returns>
    Protected Shared Function GetCuttedRanges(current As IEnumerable(Of TimeRange), previous As TimeRange) As IEnumerable(Of TimeRange)

      ' Without overlap the same sequence is returned unchanged.
      If Not HasOverlappingRanges(current, previous) Then Return current

      Dim cuttedKeys As New List(Of TimeRange)()

      For Each key In current
        cuttedKeys.AddRange(key.GetCuttedRanges(previous))
      Next

      Return cuttedKeys

    End Function

    ''' <summary>
    ''' Prüft, ob sich angegebene Zeitbereiche schneiden
    ''' </summary>
    ''' <param name="current">Zeitbereiche</param>
    ''' <param name="previous">Angenommene Grundlage dieser Buchungen</param>
    ''' <returns>True, wenn diese sich überschneiden</returns>
    Private Shared Function HasOverlappingRanges(current As IEnumerable(Of TimeRange), previous As TimeRange) As Boolean

      ' Enthält einer der Zeiträume ein anderes Zeitraumende
      For Each key In current
        If key.OverlapsWith(previous) Then Return True
      Next

      Return False

    End Function

    ''' <summary>
    ''' Holt den Faktor
    ''' </summary>
    ''' <param name="employment">Employment</param>
    ''' <param name="model">Abrechnungsmodell</param>
    ''' <returns>Faktor</returns>
    Protected Shared Function GetFactor(employment As Employment, model As SettlementModel) As Decimal

      Select Case model.FactorSource

        Case HumanResourcesEnums.AbrechnungsmodellFaktorquellen.Konstant
          ' Factors are rounded to 4 decimals, with midpoints going to even. Example: hourly wage
          ' 13.33 × 1.255 = 16.72915 gives 16.7292.
          Return Math.Round(model.Valuefactor, 4)

        Case HumanResourcesEnums.AbrechnungsmodellFaktorquellen.Stundenlohn
          Return Math.Round(employment.HourlyWage * model.Valuefactor, 4)

        Case Else
          ' Any other factor source gives 1, so values stay unscaled.
          Return 1D

      End Select

    End Function

    ''' <summary>
    ''' Checked, ob die Ids denselben Wert haben
    ''' </summary>
    ''' <param name="id1">Id 1</param>
    ''' <param name="id2">Id 2</param>
    ''' <returns>True, wenn sie denselben Wert haben</returns>
    Protected Shared Function AreEqual(id1 As Guid?, id2 As Guid?) As Boolean

      ' Two missing ids count as equal. One missing id and one set id never do.
      Return (Not id1.HasValue AndAlso Not id2.HasValue) OrElse (id1.HasValue AndAlso id2.HasValue AndAlso id1.Value = id2.Value)

    End Function

  End Class

End Namespace
