Imports Lorvator.DataModels.HumanResources

Namespace Assignments
''' <summary>
''' Reads companies (FST_Firmen) by id, in SortId order, within one short-lived context per call.
''' </summary>
<RepositoryComponent()>
Public Class CompaniesRepository
    Implements Models.Assignment.ICompaniesRepository

    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

        _contextFactory = contextFactory
    End Sub

    Public Function GetCompanies(companyIds As IEnumerable(Of Guid)) As IEnumerable(Of Models.Assignment.Company) Implements Models.Assignment.ICompaniesRepository.GetCompanies
        ' Nothing gives an empty array rather than Nothing.
        If companyIds Is Nothing Then Return New Models.Assignment.Company() {}

        Dim ids = companyIds.ToList
        Using db = _contextFactory.Invoke()
            db.SetAsReadOnly()

            ' The id list is the only filter. The whole projection runs as one query, and ToList
            ' reads it before the Using disposes the context. Returning the query itself would
            ' leave it to run against a disposed context.
            Return (From x In db.FST_FirmenSet
                    Where ids.Contains(x.FirmaUID)
                    Order By x.SortId
                    Select New Models.Assignment.Company With {
                        .CompanyUID = x.FirmaUID,
                        .OrganizationUID = x.OrganisationUID,
                        .ClientNumber = x.Mandantennummer,
                        .Color = x.Farbe,
                        .Name = x.Bezeichnung,
                        .Shortname = x.Kürzel,
                        .SortId = x.SortId,
                        .TaxConsultantNumber = x.Beraternummer}).ToList
        End Using
    End Function

End Class
End Namespace
