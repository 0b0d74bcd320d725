' Holds one employee's absence period and its reason details, filled from an absence model and
' displayed as a date range with the reason's short name.
Imports HumanResourcesEnums

Namespace Solrotro
    Public Class AbsenceRange
        Public Property EmploymentUID As Guid
        Public Property EmploymentName As String
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property ReasonUID As Guid
        Public Property ReasonColor As Integer
        Public Property ReasonShortname As String
        Public Property ReasonType As FehlgrundTyp

        Public Overrides Function ToString() As String
            ' Dates use the current culture's short date format, giving text like "start - end :
            ' shortname".
            Return String.Format("{0} - {1} : {2}", StartDate.ToShortDateString, EndDate.ToShortDateString, ReasonShortname)
        End Function

        ''' <summary>
        ''' Copies only the employment and reason fields, so the caller must set StartDate and
        ''' EndDate separately.
        ''' </summary>
        Public Sub InsertFromAbsence(absence As Models.Employees.Absence)
            EmploymentUID = absence.EmploymentUID
            EmploymentName = absence.EmploymentName
            ReasonUID = absence.ReasonUID
            ReasonColor = absence.ReasonColor
            ReasonShortname = absence.ReasonShortname
            ReasonType = absence.ReasonType
        End Sub
    End Class
End Namespace
