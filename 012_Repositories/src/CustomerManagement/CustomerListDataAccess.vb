Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.CustomerManagement

Namespace CustomerManagement
''' <summary>
''' Lists and searches the customers that the given businesses and departments may see (the
''' customer visibilities); the customers are read as CustomersRepository reads them. Texts are
''' searched with IndexOf, which the MySQL provider translates with its parameter (LOCATE).
''' </summary>
<RepositoryComponent>
Public Class CustomerListDataAccess
	Implements ICustomerListRepository

	''' <summary>
	''' Each call opens and disposes its own context from this factory.
	''' </summary>
	Private ReadOnly _contextFactory As Func(Of Entities)
	''' <summary>
	''' Built over the same factory. It supplies the ids of the customers that the businesses and
	''' departments may see.
	''' </summary>
	Private ReadOnly _visibilities As CustomerVisibilitiesRepository

	Public Sub New(contextFactory As Func(Of Entities))
		If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
		_contextFactory = contextFactory
		_visibilities = New CustomerVisibilitiesRepository(contextFactory)
	End Sub

	''' <summary>
	''' The customer states that are not cancelled, in their order.
	''' </summary>
	Public Function GetStates() As IEnumerable(Of FilterData(Of Guid)) Implements ICustomerListRepository.GetStates
		Using context = _contextFactory()
			' Returns only customer states (Typ Kunde) that are not cancelled, ordered by SortId.
			' ToList reads them before the context is disposed.
			Return (From x In context.StatuswerteSet
					Where x.Typ = StatuswerteTypen.Kunde AndAlso Not x.Storno
					Order By x.SortId
					Select New FilterData(Of Guid) With {.Value = x.StatusUID, .Name = x.Bezeichnung, .ShortName = x.Kürzel, .Color = x.Farbe, .SortId = x.SortId}).ToList()
		End Using
	End Function

	Public Function GetCustomer(id As Guid) As Customer Implements ICustomerListRepository.GetCustomer
		Using context = _contextFactory()
			context.SetAsReadOnly()
			' Uses the same mapping as CustomersRepository with an id filter. No visibility check
			' applies here, and an unknown id gives Nothing.
			Return CustomersRepository.GetCustomers(context, Function(x) x.KundeUID = id).FirstOrDefault()
		End Using
	End Function

	''' <summary>
	''' Customers whose names, companies, addresses or contact persons (as the options pick) hold
	''' the search text.
	''' </summary>
	Public Function SearchCustomers(searchString As String, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), options As CustomerSearchOptions) As IList(Of Customer) Implements ICustomerListRepository.SearchCustomers
		' Nothing becomes a string so that every IndexOf call has an argument.
		Dim text = If(searchString, "")
		' Each flag switches one part of an OR. With only SearchInCompanies set and the text
		' "Bau", a customer matches when Firma holds "Bau". Addresses and contacts are checked
		' with subqueries on KundenbetriebeSet and AnsprechpartnerSet by KundeUID, so one hit
		' among several addresses is enough.
		Return GetVisibleCustomers(businesses, departments,
			Function(context, customers) customers.Where(Function(x) (options.SearchInCustomers AndAlso (x.Bezeichnung.IndexOf(text) >= 0 OrElse x.Name.IndexOf(text) >= 0 OrElse x.Vorname.IndexOf(text) >= 0 OrElse x.Suchname.IndexOf(text) >= 0)) OrElse
				(options.SearchInCompanies AndAlso x.Firma.IndexOf(text) >= 0) OrElse
				(options.SearchInAddresses AndAlso context.KundenbetriebeSet.Any(Function(a) a.KundeUID = x.KundeUID AndAlso (a.Bezeichnung.IndexOf(text) >= 0 OrElse a.Strasse.IndexOf(text) >= 0 OrElse a.Ort.IndexOf(text) >= 0))) OrElse
				(options.SearchInContacts AndAlso context.AnsprechpartnerSet.Any(Function(c) c.KundeUID = x.KundeUID AndAlso (c.Rufname.IndexOf(text) >= 0 OrElse c.Nachname.IndexOf(text) >= 0 OrElse c.Vorname.IndexOf(text) >= 0)))))
	End Function

	''' <summary>
	''' Customers that match every field that is given.
	''' </summary>
	Public Function GetCustomers(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), searchOptions As CustomerSearchFields) As IEnumerable(Of Customer) Implements ICustomerListRepository.GetCustomers
		Return GetVisibleCustomers(businesses, departments,
			Function(context, customers)
				' Each given field narrows the set further, so all given fields must match. A
				' field left empty adds no condition.
				With searchOptions
					If Not String.IsNullOrEmpty(.City) Then customers = customers.Where(Function(x) x.Ort.IndexOf(.City) >= 0)
					If Not String.IsNullOrEmpty(.CompanyName) Then customers = customers.Where(Function(x) x.Firma.IndexOf(.CompanyName) >= 0)
					Dim number As Integer
					' CustomerId filters only when it parses as a whole number, and then by
					' equality. Text that is not a number is ignored rather than raising an error.
					If Integer.TryParse(.CustomerId, number) Then customers = customers.Where(Function(x) x.Kundennummer = number)
					If Not String.IsNullOrEmpty(.Description) Then customers = customers.Where(Function(x) x.Bezeichnung.IndexOf(.Description) >= 0)
					If Not String.IsNullOrEmpty(.Email) Then customers = customers.Where(Function(x) x.Email.IndexOf(.Email) >= 0)
					If Not String.IsNullOrEmpty(.FirstName) Then customers = customers.Where(Function(x) x.Vorname.IndexOf(.FirstName) >= 0)
					If Not String.IsNullOrEmpty(.LastName) Then customers = customers.Where(Function(x) x.Name.IndexOf(.LastName) >= 0)
					' The post code must start with the text (IndexOf = 0): "10" matches "10115"
					' but not "21077". The other text fields match anywhere in the value.
					If Not String.IsNullOrEmpty(.PostCode) Then customers = customers.Where(Function(x) x.PLZ.IndexOf(.PostCode) = 0)
					If Not String.IsNullOrEmpty(.SearchName) Then customers = customers.Where(Function(x) x.Suchname.IndexOf(.SearchName) >= 0)
					' A phone text matches either Telefon1 or Mobil.
					If Not String.IsNullOrEmpty(.Telefone) Then customers = customers.Where(Function(x) x.Telefon1.IndexOf(.Telefone) >= 0 OrElse x.Mobil.IndexOf(.Telefone) >= 0)
					' Customers without a branch never match a given branch list; the same holds
					' for states on the next line.
					If .Branches?.Any() Then customers = customers.Where(Function(x) x.BrancheUID.HasValue AndAlso .Branches.Contains(x.BrancheUID.Value))
					If .States?.Any() Then customers = customers.Where(Function(x) x.StatusUID.HasValue AndAlso .States.Contains(x.StatusUID.Value))
					If .Types?.Any() Then
						' The enum values are turned into a list of Integer so the query compares
						' plain numbers with the Typ column. VIP levels below are handled the same
						' way.
						Dim types = .Types.Cast(Of Integer).ToList()
						customers = customers.Where(Function(x) types.Contains(x.Typ))
					End If
					If .VIPLevels?.Any() Then
						Dim levels = .VIPLevels.Cast(Of Integer).ToList()
						customers = customers.Where(Function(x) levels.Contains(x.VIPLevel))
					End If
				End With
				Return customers
			End Function)
	End Function

	''' <summary>
	''' Customers with a contact person whose e-mail or telephone contact holds the given text.
	''' </summary>
	Public Function GetCustomers(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), searchOptions As ContactSearchFields) As IEnumerable(Of Customer) Implements ICustomerListRepository.GetCustomers
		' A customer matches when any of its contact persons has a matching contact way.
		' GetContactWays builds that subquery.
		Return GetVisibleCustomers(businesses, departments,
			Function(context, customers) customers.Where(Function(x) GetContactWays(context, searchOptions).Any(Function(w) w.contact.KundeUID = x.KundeUID)))
	End Function

	Public Function SearchByContact(searchOptions As ContactSearchFields) As IEnumerable(Of CustomerSearchResult) Implements ICustomerListRepository.SearchByContact
		Using context = _contextFactory()
			context.SetAsReadOnly()
			' Unlike the other searches, no visibility filter or Storniert check is applied. One
			' result is made per matching contact way, so a customer with two matching ways
			' appears twice.
			Return (From w In GetContactWays(context, searchOptions)
					Join customer In context.KundenSet On w.contact.KundeUID Equals customer.KundeUID
					Select New CustomerSearchResult With {.CustomerUID = customer.KundeUID, .CustomerName = customer.Bezeichnung, .City = customer.Ort, .Street = customer.Strasse,
						.ReferencePartnerUID = w.contact.AnsprechpartnerUID, .ReferencePartnerName = w.contact.Rufname, .ContactInfo = w.way.Kontakt}).ToList()
		End Using
	End Function

	''' <summary>
	''' The contact ways that match: e-mail addresses (types 10 and 11) by the e-mail text, the
	''' other ways by the telephone text, both compared in the form the store cleans them to.
	''' </summary>
	Private Shared Function GetContactWays(context As Entities, searchOptions As ContactSearchFields) As IQueryable(Of ContactWayMatch)
		' searchOptions may be Nothing. Both texts are then Nothing, and no way matches.
		Dim mail = searchOptions?.Email
		' The search phone number is cleaned in code and the stored one by the context's
		' GetCleanInternationalTelefone, so both sides are compared in the same form.
		Dim telefone = StringMethods.Conversion.GetCleanedTelefoneNumber(searchOptions?.Telefone)
		' Mail-type ways are compared only with the e-mail text, and all other ways only with the
		' phone text. When both texts are given, either match is enough.
		Return From way In context.AnsprechpartnerKontakteSet
			   Join contact In context.AnsprechpartnerSet On way.AnsprechpartnerUID Equals contact.AnsprechpartnerUID
			   Where (Not String.IsNullOrEmpty(mail) AndAlso (way.Typ = KontaktTypen.Mail OrElse way.Typ = KontaktTypen.MailPlan) AndAlso way.Kontakt.IndexOf(mail) >= 0) OrElse
					 (Not String.IsNullOrEmpty(telefone) AndAlso way.Typ <> KontaktTypen.Mail AndAlso way.Typ <> KontaktTypen.MailPlan AndAlso context.GetCleanInternationalTelefone(way.Kontakt).IndexOf(telefone) >= 0)
			   Select New ContactWayMatch With {.way = way, .contact = contact}
	End Function

	''' <summary>
	''' A named type rather than an anonymous one, so the joined pair can be returned as an
	''' IQueryable from GetContactWays and used in other queries.
	''' </summary>
	Private Class ContactWayMatch
		Public Property way As AnsprechpartnerKontakte
		Public Property contact As Ansprechpartner
	End Class

	Private Function GetVisibleCustomers(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), filter As Func(Of Entities, IQueryable(Of Kunden), IQueryable(Of Kunden))) As IList(Of Customer)
		' Visible ids are read first, through the visibility repository. Nothing for businesses or
		' departments is passed as an empty set.
		Dim visible = _visibilities.GetVisibleCustomerIds(If(businesses, {}), If(departments, {})).ToList()
		Using context = _contextFactory()
			context.SetAsReadOnly()
			' Only visible, not cancelled customers reach the caller's filter. The result is kept
			' as a query of keys, not read here, and is passed into the filter given to
			' CustomersRepository.GetCustomers.
			Dim ids = filter(context, context.KundenSet.Where(Function(x) visible.Contains(x.KundeUID) AndAlso Not x.Storniert)).Select(Function(x) x.KundeUID)
			Return CustomersRepository.GetCustomers(context, Function(x) ids.Contains(x.KundeUID))
		End Using
	End Function

End Class
End Namespace
