' Company-board lookup: a filtered employment list, then one entry's detail resolved at a given
' visibility level.
Namespace Solrotro.Companyboard
Public Interface ICompanyboardRepository
    Function GetEmploymentsList(filter As CompanyBoardFilter) As IEnumerable(Of ListEmployment)
    Function GetEmploymentDetail(employment As ListEmployment, visibility As HumanResourcesEnums.Sichtbarkeitslevel) As DetailEmployment
End Interface
End Namespace
