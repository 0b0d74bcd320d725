' Holds one employment's time account figures for a whole year as plain auto-properties. It
' carries identifying and organisational data (employee, business, department, cost center,
' activity, group, workplace), four limit values, six figures for each calendar month, and a
' matching Summary set. No property computes or validates anything, so whoever fills the object
' supplies every value, including the Summary figures, and nothing here keeps those in step with
' the monthly ones. The one method, HasLimitsSet, reads only the four limit properties, so its
' answer does not depend on which month figures have been filled.
Imports HumanResourcesEnums
Imports ExtensionMethods

Namespace TimeAccounts

    ''' <summary>
    ''' A new instance has every Double and Int32 property at 0 and every Guid at Guid.Empty. The
    ''' strings, the photo bytes and CostCenterIdExtern stay Nothing until they are assigned.
    ''' </summary>
    Public Class EmploymentAccountSummary

        #Region "Für allgemeine Infos"

            Public Property EmploymentUID As Guid

            ''' <summary>
            ''' Raw image bytes exposed as the array itself, so writing into the returned array
            ''' changes what this object holds.
            ''' </summary>
            Public Property EmployeeFoto As Byte()

            Public Property EmployeeId As Int32

            Public Property EmployeeNickname As String

            Public Property AccountType As Zeitkontoart

            Public Property AccountValueType As AccountValueTypes

            ''' <summary>
            ''' HasLimitsSet treats 0 in any of the four limits as unset, so a limit deliberately
            ''' set to exactly 0 cannot be told apart from one never assigned.
            ''' </summary>
            Public Property LimitHoursMinus1 As Double

            Public Property LimitHoursMinus2 As Double

            Public Property LimitHoursPlus1 As Double

            Public Property LimitHoursPlus2 As Double

            Public Property ActivityName As String

            Public Property EmploymentGroupName As String

            Public Property WorkplaceName As String

            Public Property BusinessUID As Guid

            Public Property BusinessColor As Int32

            Public Property BusinessName As String

            Public Property BusinessSortId As Int32

            Public Property CostCenterId As Int32

            ''' <summary>
            ''' Unlike CostCenterId this is nullable, so Nothing means no external id is present,
            ''' which stays distinct from an id of 0.
            ''' </summary>
            Public Property CostCenterIdExtern As Int32?

            Public Property CostCenterName As String

            Public Property CostCenterShortname As String

            Public Property DepartmentUID As Guid

            Public Property DepartmentColor As Int32

            Public Property DepartmentName As String

            Public Property DepartmentSortId As Int32

        #End Region

        #Region "Für Januar"

            ''' <summary>
            ''' Each month repeats the same six Double figures under its own prefix, so code reading
            ''' a month by name must use the matching prefix. A month that was never filled reads as
            ''' 0, not as missing.
            ''' </summary>
            Public Property JanuaryRequired As Double

            Public Property JanuaryWorked As Double

            Public Property JanuaryAbsence As Double

            Public Property JanuaryEqualization As Double

            Public Property JanuaryDifference As Double

            Public Property JanuaryBalance As Double

        #End Region

        #Region "Für Februar"

            Public Property FebruaryRequired As Double

            Public Property FebruaryWorked As Double

            Public Property FebruaryAbsence As Double

            Public Property FebruaryEqualization As Double

            Public Property FebruaryDifference As Double

            Public Property FebruaryBalance As Double

        #End Region

        #Region "Für März"

            Public Property MarchRequired As Double

            Public Property MarchWorked As Double

            Public Property MarchAbsence As Double

            Public Property MarchEqualization As Double

            Public Property MarchDifference As Double

            Public Property MarchBalance As Double

        #End Region

        #Region "Für April"

            Public Property AprilRequired As Double

            Public Property AprilWorked As Double

            Public Property AprilAbsence As Double

            Public Property AprilEqualization As Double

            Public Property AprilDifference As Double

            Public Property AprilBalance As Double

        #End Region

        #Region "Für Mai"

            Public Property MayRequired As Double

            Public Property MayWorked As Double

            Public Property MayAbsence As Double

            Public Property MayEqualization As Double

            Public Property MayDifference As Double

            Public Property MayBalance As Double

        #End Region

        #Region "JuneRequired"

            ''' <summary>
            ''' June through December keep the same six-figure pattern as January, even though these
            ''' regions are labelled with a property name instead of the month.
            ''' </summary>
            Public Property JuneRequired As Double

            Public Property JuneWorked As Double

            Public Property JuneAbsence As Double

            Public Property JuneEqualization As Double

            Public Property JuneDifference As Double

            Public Property JuneBalance As Double

        #End Region

        #Region "JulyRequired"

            Public Property JulyRequired As Double

            Public Property JulyWorked As Double

            Public Property JulyAbsence As Double

            Public Property JulyEqualization As Double

            Public Property JulyDifference As Double

            Public Property JulyBalance As Double

        #End Region

        #Region "AugustRequired"

            Public Property AugustRequired As Double

            Public Property AugustWorked As Double

            Public Property AugustAbsence As Double

            Public Property AugustEqualization As Double

            Public Property AugustDifference As Double

            Public Property AugustBalance As Double

        #End Region

        #Region "SeptemberRequired"

            Public Property SeptemberRequired As Double

            Public Property SeptemberWorked As Double

            Public Property SeptemberAbsence As Double

            Public Property SeptemberEqualization As Double

            Public Property SeptemberDifference As Double

            Public Property SeptemberBalance As Double

        #End Region

        #Region "OctoberRequired"

            Public Property OctoberRequired As Double

            Public Property OctoberWorked As Double

            Public Property OctoberAbsence As Double

            Public Property OctoberEqualization As Double

            Public Property OctoberDifference As Double

            Public Property OctoberBalance As Double

        #End Region

        #Region "NovemberRequired"

            Public Property NovemberRequired As Double

            Public Property NovemberWorked As Double

            Public Property NovemberAbsence As Double

            Public Property NovemberEqualization As Double

            Public Property NovemberDifference As Double

            Public Property NovemberBalance As Double

        #End Region

        #Region "DecemberRequired"

            Public Property DecemberRequired As Double

            Public Property DecemberWorked As Double

            Public Property DecemberAbsence As Double

            Public Property DecemberEqualization As Double

            Public Property DecemberDifference As Double

            Public Property DecemberBalance As Double

        #End Region

        #Region "Für 1. bis 6. Monat bzw. 7. bis 12. Monat"

            ''' <summary>
            ''' These six figures are stored on their own and are not derived from the month
            ''' properties. The object does not record whether they hold months 1 to 6 or 7 to 12,
            ''' so the caller must track which half was loaded.
            ''' </summary>
            Public Property SummaryRequired As Double

            Public Property SummaryWorked As Double

            Public Property SummaryAbsence As Double

            Public Property SummaryEqualization As Double

            Public Property SummaryDifference As Double

            Public Property SummaryBalance As Double

        #End Region

        ''' <summary>
        ''' Returns True as soon as any one of the four limits differs from 0, and negative values
        ''' count too. For example, LimitHoursMinus1 = -10 with the other three at 0 gives True, and
        ''' all four at 0 gives False. A NaN limit also gives True, because NaN &lt;&gt; 0 evaluates
        ''' to True.
        ''' </summary>
        Public Function HasLimitsSet() As Boolean
            Return LimitHoursMinus1 <> 0 OrElse LimitHoursMinus2 <> 0 OrElse LimitHoursPlus1 <> 0 OrElse LimitHoursPlus2 <> 0
        End Function

    End Class

End Namespace
