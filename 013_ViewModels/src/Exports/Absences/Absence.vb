Namespace Exports.Absences
    ''' <summary>
    ''' One absence as the absences export writes it: one value per GLExports.Absences.AbsenceFields
    ''' member.
    ''' </summary>
    Public Class Absence
        Public Property AbsenceDays As Double
        Public Property AbsenceHours As Double
        Public Property Day As Date
        Public Property EmployeeId As Integer
        Public Property ReasonShortName As String
    End Class
End Namespace
