' Tracks added, changed and deleted customer companies in memory and writes them to the database
' as one batch. Reads merge database rows, mapped to the model by one shared projection, with the
' pending in-memory sets, so callers see edits that are not yet saved. Every read and every save
' gets a new context from the factory and disposes it afterwards. SaveChanges applies updates,
' then deletions, then insertions to a single context, commits, and only then empties the pending
' sets.
Imports System.Collections.Generic
Imports System.Data.Entity
Imports System.Linq
Imports Lorvator.DataModels.HumanResources

Namespace CustomerManagement
    Public Class CustomerCompaniesRepository
        Implements Models.CustomerManagement.ICustomerCompaniesRepository

        ''' <summary>
        ''' Companies marked as changed; at save their values are copied onto the existing rows, and
        ''' on reads they replace the database version.
        ''' </summary>
        Private ReadOnly _changedCompanies As New HashSet(Of Models.CustomerManagement.CustomerCompany)
        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Only the key is kept, since deletion needs nothing else; an id in this set hides that
        ''' company from both read methods.
        ''' </summary>
        Private ReadOnly _deletdCompanies As New HashSet(Of Guid)
        ''' <summary>
        ''' Companies added since the last save or clear; they are returned from memory until
        ''' SaveChanges inserts them.
        ''' </summary>
        Private ReadOnly _newCompanies As New HashSet(Of Models.CustomerManagement.CustomerCompany)

        ''' <summary>
        ''' A factory is kept instead of a context so that each operation opens its own short-lived
        ''' context.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        Public Sub Add(company As Models.CustomerManagement.CustomerCompany) Implements Models.CustomerManagement.ICustomerCompaniesRepository.Add
            ' Null and repeated adds are ignored.
            If company Is Nothing OrElse _newCompanies.Contains(company) Then Return

            _newCompanies.Add(company)
        End Sub

        ''' <summary>
        ''' A company that is still pending as new is just dropped, so it never reaches the
        ''' database; any other company has its id queued for deletion. In both cases its pending
        ''' update is discarded, so no update is written for a row that goes away.
        ''' </summary>
        Public Sub Delete(company As Models.CustomerManagement.CustomerCompany) Implements Models.CustomerManagement.ICustomerCompaniesRepository.Delete
            If company Is Nothing Then Return

            If _newCompanies.Contains(company) Then
                _newCompanies.Remove(company)
            Else
                _deletdCompanies.Add(company.CompanyUID)
            End If

            _changedCompanies.Remove(company)
        End Sub

        Public Sub MarkAsChanged(company As Models.CustomerManagement.CustomerCompany) Implements Models.CustomerManagement.ICustomerCompaniesRepository.MarkAsChanged
            If company Is Nothing OrElse _changedCompanies.Contains(company) Then Return

            _changedCompanies.Add(company)
        End Sub

        ''' <summary>
        ''' Lookup order is deleted ids, then changed, then new, then the database. An id queued for
        ''' deletion returns Nothing even while its row still exists.
        ''' </summary>
        Public Function GetCompany(id As Guid) As Models.CustomerManagement.CustomerCompany Implements Models.CustomerManagement.ICustomerCompaniesRepository.GetCompany
            If _deletdCompanies.Contains(id) Then Return Nothing

            Dim result = _changedCompanies.FirstOrDefault(Function(x) x.CompanyUID = id)
            If result Is Nothing Then result = _newCompanies.FirstOrDefault(Function(x) x.CompanyUID = id)

            If result Is Nothing Then
                Using context = _contextFactory.Invoke()
                    result = (From x In GetCompanies(context)
                              Where x.CompanyUID = id).FirstOrDefault
                End Using
            End If

            Return result
        End Function

        Public Function GetCustomerCompanies(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of Models.CustomerManagement.CustomerCompany) _
            Implements Models.CustomerManagement.ICustomerCompaniesRepository.GetCustomerCompanies

            ' A null id list yields an empty array rather than an exception.
            If customerIds Is Nothing Then Return New Models.CustomerManagement.CustomerCompany() {}

            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()

                ' Changed ids are excluded so their unsaved values come from memory rather than
                ' the stale row, and deleted ids are excluded so they disappear from the result.
                Dim excludedIds = _changedCompanies.Select(Function(x) x.CompanyUID).Union(_deletdCompanies)

                ' Only get a list because next statement will close this context
                Dim result = (From x In GetCompanies(context)
                              Where customerIds.Contains(x.CustomerUID) AndAlso
                                     Not excludedIds.Contains(x.CompanyUID)).ToList

                '  Add only added or changed companies which not havee been already retrieved into the result list
                result.AddRange((From x In _changedCompanies.Union(_newCompanies)
                                 Where customerIds.Contains(x.CustomerUID) AndAlso
                                     Not _deletdCompanies.Contains(x.CompanyUID)))

                ' Example: customer C has rows A and B, B is marked changed and new company N is
                ' added for C. The query returns A, AddRange appends B and N, and the result is A,
                ' B, N.
                Return result
            End Using
        End Function

        ''' <summary>
        ''' Returns an IQueryable, so the Where filters the callers add are composed into the
        ''' database query. The stored company form is cast to the enum here.
        ''' </summary>
        Private Function GetCompanies(context As Entities) As IQueryable(Of Models.CustomerManagement.CustomerCompany)
            Return From x In context.KundenfirmenSet
                   Select New Models.CustomerManagement.CustomerCompany With
                       {
                           .City = x.Ort,
                           .CompanyUID = x.FirmaUID,
                           .CourtOfRegistration = x.RegisterGericht,
                           .CreditorId = x.KreditorNummer,
                           .CustomerUID = x.KundeUID,
                           .DebitorId = x.DebitorNummer,
                           .Firmation = x.Firma,
                           .Lead = x.Vorstand,
                           .Name = x.Bezeichnung,
                           .Note = x.Notiz,
                           .NumberOfRegistration = x.RegisterNr,
                           .PostCode = x.PLZ,
                           .SalesTaxId = x.UmsatzsteuerIdentnummer,
                           .SortId = x.SortId,
                           .Street = x.Strasse,
                           .TaxId = x.Steuernummer,
                           .Type = CType(x.Unternehmensform, HumanResourcesEnums.Unternehmensformen),
                           .ValidFrom = x.GültigAb,
                           .ValidTo = x.GültigBis
                       }
        End Function

        ''' <summary>
        ''' Discards all pending work without touching the database; SaveChanges also calls it after
        ''' a successful commit.
        ''' </summary>
        Public Sub ClearChanges() Implements Models.CustomerManagement.ICustomerCompaniesRepository.ClearChanges
            _changedCompanies.Clear()
            _deletdCompanies.Clear()
            _newCompanies.Clear()
        End Sub

        Public Sub SaveChanges() Implements Models.CustomerManagement.ICustomerCompaniesRepository.SaveChanges
            Using context = _contextFactory.Invoke()
                ' An explicitly opened connection stays open across the lookup queries and the
                ' commit instead of being reopened for each query.
                context.Database.Connection.Open()

                SaveChanges(context)

                context.SaveChanges()

                ' Runs only if the commit did not throw, so failed changes stay pending and can be
                ' saved again.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Applies pending work to a caller's context without committing or clearing, so the caller
        ''' can commit it together with other changes. The caller must call ClearChanges after
        ''' committing.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedCompanies.Count > 0 Then SaveChangedCompanies(context)
            If _deletdCompanies.Count > 0 Then SaveDeletedCompanies(context)
            If _newCompanies.Count > 0 Then SaveNewCompanies(context)
        End Sub

        Private Sub SaveChangedCompanies(context As Entities)
            Dim ids = _changedCompanies.Select(Function(x) x.CompanyUID)
            ' Loads the current rows of all changed companies in one query, keyed by id for the
            ' loop below.
            Dim originals = (From x In context.KundenfirmenSet
                             Where ids.Contains(x.FirmaUID)).
                 ToDictionary(Function(x) x.FirmaUID,
                              Function(x) x)

            Dim original As Kundenfirmen = Nothing
            For Each company In _changedCompanies
                ' A changed company that has no stored row is skipped; it is neither inserted nor
                ' reported.
                If originals.TryGetValue(company.CompanyUID, original) Then
                    original.Bezeichnung = company.Name
                    original.DebitorNummer = company.DebitorId
                    original.Firma = company.Firmation
                    original.FirmaUID = company.CompanyUID
                    original.GültigAb = company.ValidFrom
                    original.GültigBis = company.ValidTo
                    original.KreditorNummer = company.CreditorId
                    original.KundeUID = company.CustomerUID
                    original.Notiz = company.Note
                    original.Ort = company.City
                    original.PLZ = company.PostCode
                    original.RegisterGericht = company.CourtOfRegistration
                    original.RegisterNr = company.NumberOfRegistration
                    original.SortId = company.SortId
                    original.Steuernummer = company.TaxId
                    original.Strasse = company.Street
                    original.UmsatzsteuerIdentnummer = company.SalesTaxId
                    original.Unternehmensform = company.Type
                    original.Vorstand = company.Lead
                End If
            Next
        End Sub

        Private Sub SaveDeletedCompanies(context As Entities)
            ' The rows are loaded first because RemoveRange works on tracked entities; the delete
            ' itself runs at commit.
            context.KundenfirmenSet.RemoveRange((From x In context.KundenfirmenSet
                                                 Where _deletdCompanies.Contains(x.FirmaUID)).
                                 ToList())
        End Sub

        Private Sub SaveNewCompanies(context As Entities)
            ' The query is deferred and runs when AddRange enumerates it, creating one new entity
            ' per pending company.
            Dim companies = From x In _newCompanies
                            Select New Kundenfirmen With
                                {
                                    .Bezeichnung = x.Name,
                                    .DebitorNummer = x.DebitorId,
                                    .Firma = x.Firmation,
                                    .FirmaUID = x.CompanyUID,
                                    .GültigAb = x.ValidFrom,
                                    .GültigBis = x.ValidTo,
                                    .KreditorNummer = x.CreditorId,
                                    .KundeUID = x.CustomerUID,
                                    .Notiz = x.Note,
                                    .Ort = x.City,
                                    .PLZ = x.PostCode,
                                    .RegisterGericht = x.CourtOfRegistration,
                                    .RegisterNr = x.NumberOfRegistration,
                                    .SortId = x.SortId,
                                    .Steuernummer = x.TaxId,
                                    .Strasse = x.Street,
                                    .UmsatzsteuerIdentnummer = x.SalesTaxId,
                                    .Unternehmensform = x.Type,
                                    .Vorstand = x.Lead
                                }
            context.KundenfirmenSet.AddRange(companies)
        End Sub
    End Class
End Namespace
