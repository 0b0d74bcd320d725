Imports HumanResourcesEnums
Imports Xunit
Imports Assignments = HumanResourcesEnums.EnumToEnumAssignments

Namespace HumanResourcesEnumsTests
    Public Class ReportAssignmentsTests
        <Fact>
        Public Sub ReportsGetTheirCategoryGroupAndSubreports()
            ' One report is followed through both lookups. Urlaubsantrag maps to the category
            ' Erfassungsformulare and the group ErfassungFehlzeiten, and that group maps back to
            ' the same category.
            Assert.Equal(ReportCategorys.Erfassungsformulare, Assignments.Reports.GetReportCategory(HumanResourcesEnums.Reports.Urlaubsantrag))
            Assert.Equal(ReportGroups.ErfassungFehlzeiten, Assignments.Reports.GetReportGroup(HumanResourcesEnums.Reports.Urlaubsantrag))
            Assert.Equal(ReportCategorys.Erfassungsformulare, Assignments.Reports.GetReportGroupCategory(ReportGroups.ErfassungFehlzeiten))
            ' The subreports come back in a fixed order, and Assert.Equal compares them element by
            ' element, so reordering the assignment breaks this line.
            Assert.Equal({Subreport.EmploymentWebAccessInfoCover, Subreport.EmploymentWebAccessInfoPage, Subreport.EmploymentWebAccessInfoTutorial},
                         Assignments.Reports.GetSubreports(HumanResourcesEnums.Reports.EmploymentWebAccessInfo))
            ' A report without subreports yields an empty sequence, not Nothing, since
            ' Assert.Empty rejects a null collection.
            Assert.Empty(Assignments.Reports.GetSubreports(HumanResourcesEnums.Reports.Telefonliste))
            ' The raw value 1 cast to Reports is expected to be assigned to Allgemein.
            Assert.Equal(ReportCategorys.Allgemein, Assignments.Reports.GetReportCategory(CType(1, HumanResourcesEnums.Reports)))
        End Sub

        <Fact>
        Public Sub TheGroupsCategoryIsTheReportsOwnCategory()
            ' Every defined Reports value is checked so that its category read directly equals the
            ' category read via its group. ArbeitszeitenListe and ArbeitszeitenErfassen are
            ' skipped, so for those two the lookups are not required to agree.
            For Each report As HumanResourcesEnums.Reports In [Enum].GetValues(GetType(HumanResourcesEnums.Reports))
                If report = HumanResourcesEnums.Reports.ArbeitszeitenListe OrElse report = HumanResourcesEnums.Reports.ArbeitszeitenErfassen Then Continue For
                Assert.Equal(Assignments.Reports.GetReportCategory(report),
                             Assignments.Reports.GetReportGroupCategory(Assignments.Reports.GetReportGroup(report)))
            Next
        End Sub
    End Class
End Namespace
