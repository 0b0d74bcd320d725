Imports GLExports
Imports GLExports.Absences

Namespace Exports.Absences
    ''' <summary>
    ''' Gives an absence's values in the order of the export definition's fields.
    ''' </summary>
    Public Class AbsenceValueFetcher

        Public Function GetValues(definition As Export, absence As Absence) As List(Of String)
            ' Gives one string per entry of definition.Fields, in the same order, so each value
            ' lands in its field's column. Each field is cast to AbsenceFields.
            Return definition.Fields.Select(Function(field) GetValue(CType(field, AbsenceFields), absence)).ToList()
        End Function

        Private Shared Function GetValue(field As AbsenceFields, absence As Absence) As String
            Select Case field
                Case AbsenceFields.AbsenceDays : Return absence.AbsenceDays.ToString()
                Case AbsenceFields.AbsenceHours : Return absence.AbsenceHours.ToString()
                Case AbsenceFields.Day : Return absence.Day.ToShortDateString()
                Case AbsenceFields.EmployeeId : Return absence.EmployeeId.ToString()
                Case AbsenceFields.ReasonShortName : Return absence.ReasonShortName
                ' A field with no case gives an empty string instead of failing, which keeps the
                ' row's column count equal to the field count.
                Case Else : Return String.Empty
            End Select
        End Function

    End Class
End Namespace
