' Adds up an employment's compensation hours that belong to the given settlement model, and
' returns the total, rounded to two decimals, with one CompensationResult per entry it counts.
' GetValue reads the hours and applies the model's sign reversal. Calculate then skips zero values
' and entries for other models.
Imports Models.Settlements

Namespace Settlements.Calculation

  ''' <summary>
  ''' Berechnet die Compensations
  ''' </summary>
  Friend Class CompensationsCalculator

    ''' <summary>
    ''' This field has no initializer, so it holds the default tuple: value 0 and compensations
    ''' Nothing. With no compensations, callers therefore get Nothing, not an empty list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_RESULT As (value As Decimal, compensations As IList(Of CompensationResult))

    ''' <summary>
    ''' Berechnet
    ''' </summary>
    ''' <param name="employment">Employment</param>
    ''' <param name="model">Abrechnungsmodell</param>
    ''' <returns>Wert und Compensations</returns>
    Public Function Calculate(employment As Employment, model As SettlementModel) As (value As Decimal, compensations As IList(Of CompensationResult))

      If employment.Compensations.Count = 0 Then Return EMPTY_RESULT

      Dim compensationResults As New List(Of CompensationResult)()
      Dim sum As Decimal

      For Each compensation In employment.Compensations

        Dim value As Decimal = GetValue(compensation, model)

        If value = 0 Then Continue For

        ' Only entries linked to this model are counted. The zero check above runs first, so
        ' zero-hour entries are skipped whatever their model.
        If compensation.SettlementModelId = model.SettlementModelUID Then

          sum += value
          compensationResults.Add(New CompensationResult(compensation, value))

        End If
      Next

      ' Only the total is rounded. Each result keeps its unrounded value, so 1.005 plus 2.001
      ' returns a total of 3.01, but the two items stay as they are.
      Return (Math.Round(sum, 2), compensationResults)

    End Function

    ''' <summary>
    ''' Holt den Wert des Gutstundeneintrags
    ''' </summary>
    ''' <param name="compensation">Compensation</param>
    ''' <param name="model">Settlement-Modell</param>
    ''' <returns>Wert</returns>
    Private Shared Function GetValue(compensation As Compensation, model As SettlementModel) As decimal

      Dim result As Decimal = compensation.Hours

      ' For example, -2.5 hours under the Negative setting becomes 2.5, while 0 is never flipped.
      If (result < 0 AndAlso model.NegateValues = HumanResourcesEnums.WerteUmkehren.Negative) OrElse
         (result > 0 AndAlso model.NegateValues = HumanResourcesEnums.WerteUmkehren.Positive) Then
        result = -result
      End If

      Return result

    End Function

  End Class

End Namespace
