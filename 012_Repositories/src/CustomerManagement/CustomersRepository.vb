' Reads customers from an Entity Framework context into customer models and queues new customers
' for insertion. Each public search builds a predicate over the Kunden table, often combined with
' ID subqueries on related company, store and contact tables. It hands that predicate to the
' shared GetCustomers, which projects matching rows to models and then fills in state details from
' a second query in SetStates. Reads open their own context from the injected factory and mark it
' read-only. SaveChanges instead writes pending customers into a context the caller supplies, and
' the pending set lasts until ClearChanges empties it.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports StringMethods

Namespace CustomerManagement
Public Class CustomersRepository
	Implements Models.CustomerManagement.ICustomersRepository

	''' <summary>
	''' Each read creates a new context from this factory and disposes it after the query is
	''' materialised.
	''' </summary>
	Private _contextFactory As Func(Of Entities)
	''' <summary>
	''' Customers passed to Add that are not yet written; of the read methods, only GetCustomer
	''' looks here, so a just-added customer is found by ID before it is saved.
	''' </summary>
	Private _newCustomers As New HashSet(Of Models.CustomerManagement.Customer)

	Public Sub New(contextFactory As Func(Of Entities))
		If contextFactory Is Nothing Then
			Throw New ArgumentNullException(NameOf(contextFactory))
		End If
		_contextFactory = contextFactory
	End Sub

	Public Sub Add(customer As Models.CustomerManagement.Customer) Implements Models.CustomerManagement.ICustomersRepository.Add
		' Nothing is ignored, and a customer the HashSet already holds, by the model's equality,
		' is kept once.
		If customer IsNot Nothing Then _newCustomers.Add(customer)
	End Sub

	Public Function GetCustomer(customerId As Guid) As Models.CustomerManagement.Customer Implements Models.CustomerManagement.ICustomersRepository.GetCustomer
		' The pending set wins: only when it has no customer with this ID is the database queried,
		' and Nothing comes back if neither has one.
		Return If(_newCustomers.FirstOrDefault(Function(x) x.CustomerUID = customerId),
			 GetCustomers(Function(x) x.KundeUID = customerId).FirstOrDefault)
	End Function

	Public Function GetCustomers(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of Models.CustomerManagement.Customer) Implements Models.CustomerManagement.ICustomersRepository.GetCustomers
		' An empty or missing ID list returns an empty result without opening a context.
		If customerIds Is Nothing OrElse customerIds.Count = 0 Then
			Return {}
		End If
		Return GetCustomers(Function(x) customerIds.Contains(x.KundeUID))
	End Function

	Public Function GetAllCustomers() As IEnumerable(Of Models.CustomerManagement.Customer) Implements Models.CustomerManagement.ICustomersRepository.GetAllCustomers
		Return GetCustomers(Function(x) True)
	End Function

	Public Function GetCustomersForName(name As String) As IList(Of Models.CustomerManagement.Customer) Implements Models.CustomerManagement.ICustomersRepository.GetCustomersForName
		If String.IsNullOrWhiteSpace(name) Then
			Return {}
		End If
		Using context = _contextFactory()
			context.SetAsReadOnly()
			' This stays an unexecuted query from the same context, so it becomes a subquery of
			' the final customer query instead of a separate round trip; that is why the
			' context-taking GetCustomers overload is used here.
			Dim customerIds = From comp In context.KundenfirmenSet
								 Where comp.Bezeichnung.Contains(name) OrElse comp.Firma.Contains(name)
								 Select comp.KundeUID
			' A customer matches if its own name, company or search name contains the text, or if
			' a linked company record does; for name "Bau", company "Bauer GmbH" matches.
			Return GetCustomers(context, Function(x) x.Bezeichnung.Contains(name) OrElse x.Firma.Contains(name) OrElse x.Suchname.Contains(name) OrElse customerIds.Contains(x.KundeUID))
		End Using
	End Function

	Public Function GetCustomersByAddress(street As String, postCode As String, city As String) As IList(Of Models.CustomerManagement.Customer) Implements Models.CustomerManagement.ICustomersRepository.GetCustomersByAddress
		' All three address parts are required; any blank part returns an empty list.
		If String.IsNullOrWhiteSpace(street) OrElse String.IsNullOrWhiteSpace(postCode) OrElse String.IsNullOrWhiteSpace(city) Then
			Return {}
		End If
		Using context = _contextFactory()
			context.SetAsReadOnly()
			Dim customerIds = From comp In context.KundenfirmenSet
								 Where comp.Strasse = street AndAlso comp.PLZ = postCode AndAlso comp.Ort = city
								 Select comp.KundeUID
			Dim customerStoreIds = From add In context.KundenbetriebeSet
										Where add.Strasse = street AndAlso add.PLZ = postCode AndAlso add.Ort = city
										Select add.KundeUID
			' AndAlso binds tighter than OrElse, so this reads as (street and post code and city
			' all equal) or the ID is in either subquery. Comparisons are exact equality, not
			' substring.
			Return GetCustomers(context, Function(x) x.Strasse = street AndAlso x.PLZ = postCode AndAlso x.Ort = city OrElse
																								customerIds.Contains(x.KundeUID) OrElse
																								customerStoreIds.Contains(x.KundeUID))
		End Using
	End Function

	Public Function GetCustomersByTelefone(number As String) As IList(Of Models.CustomerManagement.Customer) Implements Models.CustomerManagement.ICustomersRepository.GetCustomersByTelefone
		' The input is normalised first, so a number that cleans to blank returns an empty list.
		number = StringMethods.Conversion.GetCleanedTelefoneNumber(number)
		If String.IsNullOrWhiteSpace(number) Then
			Return {}
		End If
		Using context = _contextFactory()
			context.SetAsReadOnly()
			Dim customerIds = From way In context.AnsprechpartnerKontakteSet
								 Join contact In context.AnsprechpartnerSet On way.AnsprechpartnerUID Equals contact.AnsprechpartnerUID
								 Where way.Typ <> HumanResourcesEnums.KontaktTypen.Mail AndAlso way.Typ <> HumanResourcesEnums.KontaktTypen.MailPlan AndAlso context.GetCleanInternationalTelefone(way.Kontakt) = number
								 Select contact.KundeUID
			Dim customerTelefoneIds = From customer In context.KundenSet
										  Where context.GetCleanInternationalTelefone(customer.Telefon1) = number
										  Select customer.KundeUID
			' A customer matches through a contact person's phone entry or through its own first
			' phone field.
			Return GetCustomers(context, Function(x) customerIds.Contains(x.KundeUID) OrElse customerTelefoneIds.Contains(x.KundeUID))
		End Using
	End Function

	Public Function GetCustomersByEmail(mail As String) As IList(Of Models.CustomerManagement.Customer) Implements Models.CustomerManagement.ICustomersRepository.GetCustomersByEmail
		If String.IsNullOrWhiteSpace(mail) Then
			Return {}
		End If
		Using context = _contextFactory()
			context.SetAsReadOnly()
			Dim customerPrivatIds = (From way In context.AnsprechpartnerKontakteSet
										Join contact In context.AnsprechpartnerSet On way.AnsprechpartnerUID Equals contact.AnsprechpartnerUID
										Where (way.Typ = HumanResourcesEnums.KontaktTypen.Mail OrElse way.Typ = HumanResourcesEnums.KontaktTypen.MailPlan) AndAlso way.Kontakt = mail
										Select contact.KundeUID).Distinct
			Dim customerBetriebIds = (From address In context.KundenbetriebeSet
										 Where address.LeiterEmail = mail
										 Select address.KundeUID).Distinct
			' Three sources are combined: contact-person mail entries, store manager mail and the
			' customer's own mail field.
			Return GetCustomers(context, Function(x) customerPrivatIds.Contains(x.KundeUID) OrElse
												 customerBetriebIds.Contains(x.KundeUID) OrElse
												 x.Email = mail)
		End Using
	End Function

	''' <summary>
	''' Convenience overload for predicates that need no subquery from a shared context.
	''' </summary>
	Private Function GetCustomers(query As Expression(Of Func(Of Kunden, Boolean))) As List(Of Models.CustomerManagement.Customer)
		Using context = _contextFactory()
			context.SetAsReadOnly()
			Return GetCustomers(context, query)
		End Using
	End Function

	''' <summary>
	''' Shared so other code holding a context can reuse the same projection and state lookup. The
	''' predicate runs in the database, and ToList materialises the models before the context can be
	''' disposed.
	''' </summary>
	Friend Shared Function GetCustomers(context As Entities, query As Expression(Of Func(Of Kunden, Boolean))) As List(Of Models.CustomerManagement.Customer)
		Dim customers = context.KundenSet.Where(query)

		Dim customerModels = (From x In customers
									 Select x, state = x.Statuswerte
									 Select New Models.CustomerManagement.Customer With {
										 .City = x.Ort,
										 .CustomerUID = x.KundeUID,
										 .Id = x.Kundennummer,
										 .FirstName = x.Vorname,
										 .LastName = x.Name,
										 .Name = x.Bezeichnung,
										 .PostCode = x.PLZ,
										 .StateColor = -1,
										 .StateName = "Ohne Status",
										 .StateSortId = -1,
										 .StateUID = x.StatusUID,
										 .Street = x.Strasse,
										 .Type = x.Typ,
										 .VIPLevel = x.VIPLevel
									 }).ToList()

		SetCustomerLinkInfo(context, customerModels)

		Return customerModels
	End Function

	Private Shared Sub SetCustomerLinkInfo(context As Entities, customers As IEnumerable(Of Models.CustomerManagement.Customer))
		' Distinct state IDs are collected so one query serves all customers; for three customers
		' where two share state A and one has none, stateIds is {A}, and the customer without a
		' state keeps the placeholders.
		Dim stateIds As New HashSet(Of Guid)
		Dim customersWithState As New List(Of Models.CustomerManagement.Customer)
		For Each customer In customers
			If customer.StateUID.HasValue Then
				stateIds.Add(customer.StateUID.Value)
				customersWithState.Add(customer)
			End If
		Next

		SetStates(context, customers, stateIds)
	End Sub

	Private Shared Sub SetStates(context As Entities, customers As IEnumerable(Of Models.CustomerManagement.Customer), stateIds As IEnumerable(Of Guid))
		' With no customers, or when no states match, the models keep their placeholder state
		' values.
		If customers.Count = 0 Then
			Exit Sub
		End If
		Dim states = From state In context.StatuswerteSet
						 Where stateIds.Contains(state.StatusUID)
						 Select state.StatusUID, state.Bezeichnung, state.Farbe, state.SortId
		' The dictionary is keyed by StatusUID so each customer's state is read by direct lookup.
		Dim stateDic = states.ToDictionary(Function(x) x.StatusUID, Function(x) x)
		If stateDic Is Nothing OrElse stateDic.Count = 0 Then
			Exit Sub
		End If
		For Each customer In customers.Where(Function(s) s.StateUID.HasValue)
			Dim state = stateDic(customer.StateUID.Value)
			customer.StateColor = state.Farbe
			customer.StateName = state.Bezeichnung
			customer.StateSortId = state.SortId
		Next
	End Sub

	Public Sub ClearChanges()
		_newCustomers.Clear()
	End Sub

	''' <summary>
	''' The models are only added to the given context, so that context must still be saved to write
	''' them. The pending set is not emptied here; ClearChanges does that.
	''' </summary>
	Public Sub SaveChanges(context As Entities)
		If _newCustomers.Count > 0 Then
			SaveNewCustomers(context, _newCustomers)
		End If
	End Sub

	Private Shared Sub SaveNewCustomers(context As Entities, customers As IEnumerable(Of Models.CustomerManagement.Customer))
		' Each model is mapped to a new Kunden entity, keeping the model's CustomerUID as the key;
		' the query is lazy and runs when AddRange enumerates it.
		Dim dataCustomers = From customer In customers
								  Select New Kunden With {
									  .Bezeichnung = customer.Name,
									  .ErfasserUID = customer.CreatedBy,
									  .ErfasstAm = customer.CreatedAt,
									  .Firma = customer.CompanyName,
									  .KundengruppeUID = customer.GroupUID,
									  .KategorieUID = customer.CategoryUID,
									  .Kundennummer = customer.Id,
									  .KundeUID = customer.CustomerUID,
									  .Name = customer.LastName,
									  .Ort = customer.City,
									  .PLZ = customer.PostCode,
									  .Suchname = customer.SearchName,
									  .StatusUID = customer.StateUID,
									  .Strasse = customer.Street,
									  .Typ = customer.Type,
									  .VIPLevel = customer.VIPLevel,
									  .Vorname = customer.FirstName
								 }
		context.KundenSet.AddRange(dataCustomers)
	End Sub

	''' <summary>
	''' Runs on the caller's context without marking it read-only, and returns only ID and name,
	''' keyed by customer ID.
	''' </summary>
	Public Shared Function GetCustomerData(context As Entities, customerIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, CustomerData)
		Dim customers = From customer In context.KundenSet
							 Where customerIds.Contains(customer.KundeUID)

		Dim names = From customer In customers
						Select New CustomerData With {
							.Id = customer.KundeUID,
							.Name = customer.Bezeichnung
						}
		Return names.ToDictionary(Function(k) k.Id, Function(v) v)
	End Function

	Public Class CustomerData
		Property Id As Guid
		Property Name As String
	End Class
End Class
End Namespace
