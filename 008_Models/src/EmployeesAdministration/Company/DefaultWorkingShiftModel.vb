' Describes a default working shift model. It holds identifying and display data, enum-typed
' defaults for absences and the working-time basis, an average hour figure and two zero flags. For
' each day from Monday to Sunday it stores four values: working time and absence, each in hours
' and in days. The class has no behaviour of its own. Any relation between the daily values,
' AverageHours and the Zero flags is left to the code that fills it.
Imports HumanResourcesEnums
Namespace EmployeesAdministration.Company
    Public Class DefaultWorkingShiftModel
        Public Property DefaultWorkingShiftModelUID As Guid
        Public Property Id As Integer
        Public Property Title As String
        Public Property ShortName As String
        Public Property SortId As Integer
        Public Property Color As Integer
        Public Property DefaultAbsenceType As SollschichtenmodellFehlvorgabeEnum
        Public Property DefaultWorkingTimeType As SollschichtenmodellSollzeitenbasisEnum
        Public Property AverageHours As Double
        Public Property ZeroAbsences As Boolean
        Public Property ZeroWorkingTimes As Boolean

        Public Property Current As Boolean

        ''' <summary>
        ''' Each weekday repeats the same four fields, working time in hours and days and absence in
        ''' hours and days. All are Double, so fractional amounts such as half days can be stored.
        ''' </summary>
        Public Property MonWorkingTimeHours As Double
        Public Property MonWorkingTimeDays As Double
        Public Property MonAbsenceHours As Double
        Public Property MonAbsenceDays As Double

        Public Property TueWorkingTimeHours As Double
        Public Property TueWorkingTimeDays As Double
        Public Property TueAbsenceHours As Double
        Public Property TueAbsenceDays As Double

        Public Property WedWorkingTimeHours As Double
        Public Property WedWorkingTimeDays As Double
        Public Property WedAbsenceHours As Double
        Public Property WedAbsenceDays As Double

        Public Property ThuWorkingTimeHours As Double
        Public Property ThuWorkingTimeDays As Double
        Public Property ThuAbsenceHours As Double
        Public Property ThuAbsenceDays As Double

        Public Property FriWorkingTimeHours As Double
        Public Property FriWorkingTimeDays As Double
        Public Property FriAbsenceHours As Double
        Public Property FriAbsenceDays As Double

        Public Property SatWorkingTimeHours As Double
        Public Property SatWorkingTimeDays As Double
        Public Property SatAbsenceHours As Double
        Public Property SatAbsenceDays As Double

        Public Property SunWorkingTimeHours As Double
        Public Property SunWorkingTimeDays As Double
        Public Property SunAbsenceHours As Double
        Public Property SunAbsenceDays As Double

        ''' <summary>
        ''' As the comment on EmployeeSortGroup states for the same field, Storno flags whether the
        ''' entry is deleted.
        ''' </summary>
        Public Property Storno As Boolean
    End Class
End Namespace
