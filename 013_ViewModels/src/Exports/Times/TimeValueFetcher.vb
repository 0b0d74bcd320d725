Imports GLExports
Imports GLExports.Times

Namespace Exports.Times
    ''' <summary>
    ''' Gives a worktime's values in the order of the export definition's fields.
    ''' </summary>
    Public Class TimeValueFetcher

        Public Function GetValues(definition As Export, time As Time) As List(Of String)
            ' Gives one string per definition field in definition order; each field is cast to
            ' TimeFields.
            Return definition.Fields.Select(Function(field) GetValue(CType(field, TimeFields), time)).ToList()
        End Function

        Private Shared Function GetValue(field As TimeFields, time As Time) As String
            Select Case field
                ' Nullable ids become an empty string when missing. Names further down are
                ' returned as they are and may be Nothing.
                Case TimeFields.ActivityId : Return If(time.ActivityId?.ToString(), String.Empty)
                Case TimeFields.ActivityName : Return time.ActivityName
                Case TimeFields.Break : Return time.Break.ToString()
                Case TimeFields.BusinessId : Return If(time.BusinessId?.ToString(), String.Empty)
                Case TimeFields.BusinessName : Return time.BusinessName
                Case TimeFields.Day : Return time.Day.ToShortDateString()
                Case TimeFields.CostCenterId : Return If(time.CostCenterId?.ToString(), String.Empty)
                Case TimeFields.CostCenterName : Return time.CostCenterName
                Case TimeFields.DepartmentId : Return If(time.DepartmentId?.ToString(), String.Empty)
                Case TimeFields.DepartmentName : Return time.DepartmentName
                Case TimeFields.EmployeeFirstName : Return time.EmployeeFirstName
                Case TimeFields.EmployeeId : Return time.EmployeeId.ToString()
                Case TimeFields.EmployeeLastName : Return time.EmployeeLastName
                Case TimeFields.EmployeeNickname : Return time.EmployeeNickname
                Case TimeFields.HoursBrutto : Return time.HoursBrutto.ToString()
                Case TimeFields.HoursNetto : Return time.HoursNetto.ToString()
                ' "t" is the current culture's short time pattern, so only hours and minutes are
                ' written.
                Case TimeFields.StampIn : Return time.StampIn.ToString("t")
                Case TimeFields.StampOut : Return If(time.StampOut?.ToString("t"), String.Empty)
                Case TimeFields.WorkplaceId : Return If(time.WorkplaceId?.ToString(), String.Empty)
                Case TimeFields.WorkplaceName : Return time.WorkplaceName
                ' These use the date part of the stamps, not the booking Day, so they can differ
                ' from Day when a stamp falls on another day.
                Case TimeFields.DayFromWorkStart : Return time.StampIn.ToShortDateString()
                Case TimeFields.DayFromWorkEnd : Return If(time.StampOut?.ToShortDateString(), String.Empty)
                Case TimeFields.EmployeeIdDatev : Return time.EmployeeIdDatev
                Case TimeFields.EmployeeIdOthers : Return time.EmployeeIdOthers
                ' Fields without a case give an empty string, so the row keeps one value per
                ' field.
                Case Else : Return String.Empty
            End Select
        End Function

    End Class
End Namespace
