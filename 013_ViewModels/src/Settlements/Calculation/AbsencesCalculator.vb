Imports Models.Settlements

Namespace Settlements.Calculation

  ''' <summary>
  ''' Berechnet Abwesenheiten
  ''' </summary>
  Friend Class AbsencesCalculator
    Inherits EntityCalculator

    Private Shared ReadOnly EMPTY_RESULT As (factor As Decimal, absences As IList(Of AbsenceResult)) = (0D, New AbsenceResult() {})

    ''' <summary>
    ''' Berechnet die Abwesenheiten der Zuweisung
    ''' </summary>
    ''' <param name="employment">Mitarbeiterdatenbestand</param>
    ''' <param name="assignment">Zuweisung, für die gerechnet wird</param>
    ''' <param name="holidays1">Feiertagskalender 1</param>
    ''' <param name="holidays2">Feiertagskalender 2</param>
    ''' <returns>Wert und Abwesenheiten</returns>
    Public Function Calculate(employment As Employment, assignment As ModelAssignment, holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date)) As (factor As Decimal, absences As IList(Of AbsenceResult))

      ' AbsencesCount is checked, not Absences.Count.
      If employment.AbsencesCount = 0 Then Return EMPTY_RESULT

      Dim absenceResults As New List(Of AbsenceResult)()

      Dim sum As Decimal = 0

      Dim usedTypeIds As IEnumerable(Of Guid) = assignment.Model.AbsenceTypes

      For Each absence In employment.Absences

        Dim start As Date = absence.Day.Date
        ' The check always covers the whole calendar day from 00:00:00 to 23:59:59. Any time part
        ' of Day is ignored.
        Dim [end] As Date = absence.Day.Date.Add(New TimeSpan(23, 59, 59))

        ' Nicht berücksichtigte Abwesenheiten filtern
        If Not assignment.IsTimeSpanInModel(start, [end]) OrElse
           Not usedTypeIds.Contains(absence.TypeId) Then
          Continue For
        End If

        ' Only Stunden and Tage give a value. Any other value type makes every absence count 0, so
        ' none is listed.
        Dim value As Decimal = GetValue(assignment.Model, absence)

        If value = 0 Then
          ' Da es Sinn macht, vor allem 0-Werte nicht auszuwerten (der Satz ist ggf zu hoch, oder andere Felder weisen einen Wert aus), nur Werte != 0 auswerten
          Continue For
        End If

        Dim absenceResult As AbsenceResult = New AbsenceResult(absence, assignment.Model, value)

        sum += value

        absenceResults.Add(absenceResult)

      Next

      Return (sum, absenceResults)

    End Function

    ''' <summary>
    ''' Holt den Wert für die Abwesenheit mit Typ
    ''' </summary>
    ''' <param name="model">Modell</param>
    ''' <param name="absence">Abwesenheit</param>
    ''' <returns>Wert</returns>
    Private Shared Function GetValue(model As SettlementModel, absence As Absence) As Decimal

      Select Case model.ValueType

        Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Stunden
          ' Hours are rounded per absence before summing. Example: 7.456 gives 7.46.
          Return CDec(Math.Round(absence.Hours, 2))

        Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Tage
          Return CDec(absence.Days)

        Case Else
          Return 0D 'Diese Typen sind bei Abwesenheiten nicht von Bedeutung

      End Select

    End Function

  End Class

End Namespace
