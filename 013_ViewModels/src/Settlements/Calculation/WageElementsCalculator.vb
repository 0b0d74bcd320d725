' Adds up the values of an employment's wage elements and returns the total, rounded to two
' decimals, with one WageElementResult per element it includes. An element counts only if its type
' is selected by the model and its validity period overlaps the batch interval.
' IsWageElementApplicable holds that test, and Calculate collects the matching elements.
Imports Models.Settlements

Namespace Settlements.Calculation

  ''' <summary>
  ''' Berechnet die Wage-Elements
  ''' </summary>
  Public Class WageElementsCalculator

    ''' <summary>
    ''' Returned when the employment has no wage elements; all such calls share this one empty
    ''' array.
    ''' </summary>
    Private Shared ReadOnly EMPTY_RESULT As (value As Decimal, wageElements As IList(Of WageElementResult)) = (0D, New WageElementResult() {})

    ''' <summary>
    ''' Berechnet die WageElements eines Arbeitsverhältnisses
    ''' </summary>
    ''' <param name="batch">Batch</param>
    ''' <param name="employment">Arbeitsverhältnis</param>
    ''' <param name="model">Abrechnungsmodell</param>
    ''' <returns>Wert und Lohnartenverteilungen</returns>
    Public Shared Function Calculate(batch As Batch, employment As Employment, model As SettlementModel) As (value As Decimal, wageElements As IList(Of WageElementResult))

      If employment.WageElements.Count = 0 Then Return EMPTY_RESULT

      ' The total is kept as a Double and converted to Decimal only after the final rounding.
      Dim sum As Double = 0

      Dim wageElementResults As New List(Of WageElementResult)(employment.WageElements.Count)

      For x As Integer = 0 To employment.WageElements.Count - 1

        Dim element As WageElement = employment.WageElements(x)

        If Not IsWageElementApplicable(batch, model, element) Then Continue For

        sum += element.Value

        ' AssignmentId takes the element's own Id, while WageElementId holds the type id that the
        ' model filter checks.
        Dim result As New WageElementResult() With {
          .AssignmentId = element.Id,
          .Value = element.Value,
          .WageElementColor = element.WageElementColor,
          .WageElementId = element.WageElementId,
          .WageElementName = element.WageElementName,
          .WageElementSortId = element.WageElementSortId
        }

        wageElementResults.Add(result)

      Next

      ' Only the total is rounded; each result keeps the element's unrounded Value.
      Return (CDec(Math.Round(sum, 2)), wageElementResults)

    End Function

    ''' <summary>
    ''' Prüft, ob eine Lohnart einzubeziehen ist
    ''' </summary>
    ''' <param name="batch">Batch</param>
    ''' <param name="model">Modell</param>
    ''' <param name="element">Element</param>
    ''' <returns>True, wenn einzubeziehen</returns>
    Private Shared Function IsWageElementApplicable(batch As Batch, model As SettlementModel, element As WageElement) As Boolean

      ' Both limits are inclusive. An element counts if it starts on or before IntervalEnd and has
      ' either no ValidUntil or one on or after IntervalStart. For example, an element with no end
      ' date that starts inside the batch counts, but one whose ValidUntil falls before
      ' IntervalStart does not.
      Return model.WageElementIds.Contains(element.WageElementId) AndAlso
        batch.IntervalEnd >= element.ValidFrom AndAlso
        (Not element.ValidUntil.HasValue OrElse element.ValidUntil.Value >= batch.IntervalStart)

    End Function

  End Class

End Namespace
