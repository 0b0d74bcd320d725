' Loads a support view of one customer and searches customers by text, using a new `Entities`
' context from the factory for each public call. `GetCustomerInfo` opens that context's connection
' once and runs the private loaders in turn, each issuing its own query and ending in `ToList`, so
' all rows are read before the `Using` block disposes the context. The task actions are loaded
' from the task ids of the tasks already read, so tasks must load first. `SearchCustomer` runs two
' queries, one for customers matched by `Bezeichnung` and one for contact partners matched on many
' fields, and joins the lists.
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.Support
Imports ViewModels.Services

Namespace Support
Public Class SupportCustomerInfoRepository
    Implements ISupportCustomerInfoRepository

    ''' <summary>
    ''' Called once per public method, so each call works on its own context, which the `Using`
    ''' block disposes.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Unlike the factory it is not checked in the constructor; it is called once for each task
    ''' action that `GetCustomerTaskActions` loads.
    ''' </summary>
    Private _enumNamesService As IEnumNamesService

    Public Sub New(ByVal ContextFactory As Func(Of Entities),
                   ByVal EnumNamesService As IEnumNamesService)
        If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))
        _contextFactory = ContextFactory
        _enumNamesService = EnumNamesService
    End Sub

    Public Function GetCustomerInfo(ByVal id As Guid) As SupportCustomerInfo Implements ISupportCustomerInfoRepository.GetCustomerInfo
        ' Every loader materializes its rows before this block ends, because the returned objects
        ' must not depend on the disposed context.
        Using context = _contextFactory.Invoke
            context.SetAsReadOnly
            ' In Entity Framework, a connection opened by the caller stays open across the queries
            ' that follow until the context is disposed, instead of being opened and closed for
            ' each query.
            context.Database.Connection.Open()

            ' When no customer matches, this returns an empty `SupportCustomerInfo`, and the
            ' loaders below still run with the requested id.
            Dim customerInfo = GetBaseCustomerInfo(context, id)
            customerInfo.ContractItems = GetCustomerContractItems(context, id)
            customerInfo.CustomerPartners = GetCustomerPartners(context, id)
            customerInfo.CustomerTasks = GetCustomerTasks(context, id)
            ' The task list is already in memory, so this passes its ids into the query. With no
            ' tasks the id set is empty and no actions are returned.
            customerInfo.CustomerTaskActions = GetCustomerTaskActions(context, customerInfo.CustomerTasks.Select(Function(s) s.TaskUID))
            customerInfo.CustomerMails = GetCustomerMails(context, id)

            Return customerInfo
        End Using
    End Function


    Private Function GetBaseCustomerInfo(ByVal context As Entities, ByVal customerId As Guid) As SupportCustomerInfo
        ' Yields `Nothing` when no customer has this id.
        Dim customer As Kunden = context.KundenSet.FirstOrDefault(Function(s) s.KundeUID = customerId)

        Dim sci = New SupportCustomerInfo()
        ' On a miss `CustomerUID` keeps its default value and `Name` stays unset, so callers can
        ' tell a missing customer by these fields.
        If Not customer Is Nothing Then
            sci.CustomerUID = customerId
            sci.Name = customer.Name
        End If
        Return sci
    End Function

    Private Function GetCustomerPartners(ByVal context As Entities, ByVal customerId As Guid) As IEnumerable(Of SupportCustomerInfo.CustomerPartner)
        ' For each partner, a correlated subquery picks the first contact whose `Typ` is in the
        ' listed set. No order is given, so which row is picked when several match is not fixed.
        ' The customer filter follows the projection but runs in the same query. A partner with no
        ' such contact gets an empty `Phone`.
        Return context.AnsprechpartnerSet.Select(Function(partner) New With {
                                                     .partner = partner,
                                                     .partnerPhoneContact = context.AnsprechpartnerKontakteSet.FirstOrDefault(Function(s) s.AnsprechpartnerUID = partner.AnsprechpartnerUID AndAlso {3, 4, 0, 1, 2}.Contains(s.Typ))
                                                 }).Where(Function(s) s.partner.KundeUID = customerId).Select(Function(s) New SupportCustomerInfo.CustomerPartner() With {
                                                                                                                  .CustomerPartnerUID = s.partner.AnsprechpartnerUID,
                                                                                                                  .Name = s.partner.Rufname,
                                                                                                                  .Phone = If(s.partnerPhoneContact Is Nothing, String.Empty, s.partnerPhoneContact.Kontakt)
                                                                                                                  }).ToList()
    End Function

    ''' <summary>
    ''' The items of the customer's contracts with their article and the contract's name and state.
    ''' </summary>
    Private Function GetCustomerContractItems(ByVal context As Entities, ByVal customerId As Guid) As IEnumerable(Of SupportCustomerInfo.ContractItem)
        ' The inner join to the contract keeps only items of this customer's contracts. Article
        ' and state are left joins, so an item with no matching article or state is still
        ' returned, with an empty `ArticleName` or `ContractState`.
        Return (From item In context.VertragsobjekteSet
                Join contract In context.VerträgeSet On item.VertragUID Equals contract.VertragUID
                Where contract.KundeUID = customerId
                Group Join a In context.FST_VertragsartikelSet On item.ArtikelUID Equals a.ArtikelUID Into articles = Group
                From article In articles.DefaultIfEmpty()
                Group Join s In context.StatuswerteSet On contract.StatusUID Equals s.StatusUID Into states = Group
                From state In states.DefaultIfEmpty()
                Select New SupportCustomerInfo.ContractItem With {.ItemUID = item.VertragsObjektUID, .ArticleUID = item.ArtikelUID, .ArticleName = article.Bezeichnung,
                    .ContractUID = contract.VertragUID, .ContractName = contract.Bezeichnung, .ContractState = state.Bezeichnung, .Date = item.GültigAb}).ToList()
    End Function

    ''' <summary>
    ''' The customer's tasks, newest first, with the name and icon of their state.
    ''' </summary>
    Private Function GetCustomerTasks(ByVal context As Entities, ByVal customerId As Guid) As IEnumerable(Of SupportCustomerInfo.CustomerTask)
        ' The symbol is joined through the state's `SymbolUID`, so a task with no matching state
        ' also gets no icon. Both left joins keep such tasks in the list.
        Return (From task In context.TasksSet
                Where task.KundeUID = customerId
                Group Join s In context.StatuswerteSet On task.StatusUID Equals s.StatusUID Into states = Group
                From state In states.DefaultIfEmpty()
                Group Join y In context.SymboleSet On state.SymbolUID Equals y.SymbolUID Into symbols = Group
                From symbol In symbols.DefaultIfEmpty()
                Order By task.ErstelltAm Descending
                Select New SupportCustomerInfo.CustomerTask With {.TaskUID = task.TaskUID, .ParentTaskUID = task.ParentTaskUID, .Titel = task.Titel,
                    .StateUID = task.StatusUID, .StateName = state.Bezeichnung, .Icon = symbol.SymbolKlein, .CreationDate = task.ErstelltAm}).ToList()
    End Function

    ''' <summary>
    ''' Receives the ids as a lazy projection over the materialized task list. The query enumerates
    ''' them into an IN list.
    ''' </summary>
    Private Function GetCustomerTaskActions(ByVal context As Entities, ByVal TaskIds As IEnumerable(Of Guid)) As IEnumerable(Of SupportCustomerInfo.CustomerTaskAction)
        ' `Status` is stored as a number and cast to the enum here. The display name is added
        ' after materialization because the names service cannot be translated to SQL.
        Dim result As List(Of SupportCustomerInfo.CustomerTaskAction) = context.TaskActionsSet.Where(Function(action) TaskIds.Contains(action.TaskUID)).Select(Function(action) New SupportCustomerInfo.CustomerTaskAction() With {
                                                                                                                                                                                                                                      .ActionUID = action.TaskActionUID,
                                                                                                                                                                                                                                      .State = CType(action.Status, HumanResourcesEnums.TaskActionStatus),
                                                                                                                                                                                                                                      .TaskUID = action.TaskUID,
                                                                                                                                                                                                                                      .Titel = action.Titel
                                                                                                                                                                                                                                      }).ToList()

        ' Runs in memory over the loaded list and fills each `StateName` from the enum value.
        For Each l In result
            l.StateName = _enumNamesService.GetName(l.State)
        Next

        Return result
    End Function

    Private Function GetCustomerMails(ByVal context As Entities, ByVal customerId As Guid) As IEnumerable(Of SupportCustomerInfo.CustomerMail)
        ' The customer's own id is included so that mails linked directly to the customer are
        ' found along with those linked to its partners. For example, a customer with two partners
        ' gives three ids.
        Dim IDs As New List(Of System.Guid) From {customerId}
        ' `AddRange` enumerates the partner query at once, so it runs as a separate query before
        ' the mail query.
        IDs.AddRange(context.AnsprechpartnerSet.Where(Function(s) s.KundeUID = customerId).Select(Function(s) s.AnsprechpartnerUID).Select(Function(x) x))

        ' The local id list becomes an IN list in the SQL. Mails whose `LinkUID` is none of these
        ' ids are not returned.
        Return context.MailsSet.Where(Function(x) IDs.Contains(x.LinkUID)).Select(Function(x) New SupportCustomerInfo.CustomerMail() With {
                                                                                      .MailUID = x.MailUID,
                                                                                      .Subject = x.Betreff,
                                                                                      .Text = x.Text,
                                                                                      .Titel = x.Titel
                                                                                      }).ToList()
    End Function

    ''' <summary>
    ''' Returns partner-level hits followed by customer-level hits. A customer whose `Bezeichnung`
    ''' matches shows up in both parts: once per partner with a matching contact row, and once with
    ''' the " [Kunde] " marker and no partner id.
    ''' </summary>
    Public Function SearchCustomer(ByVal SearchString As String) As IEnumerable(Of SupportCustomerSearchResult) Implements ISupportCustomerInfoRepository.SearchCustomer
        Using context = _contextFactory.Invoke
            context.SetAsReadOnly
            context.Database.Connection.Open()

            ' `Distinct` runs in the query and compares all projected columns. The fixed
            ' `ReferencePartnerName` and `Nothing` partner id mark these rows as matches on the
            ' customer alone.
            Dim result As List(Of SupportCustomerSearchResult) = context.KundenSet.Where(Function(customer) customer.Bezeichnung.Contains(SearchString)).Select(Function(customer) New SupportCustomerSearchResult() With {
                                                                                                                                                                                                       .City = customer.Ort,
                                                                                                                                                                                                       .CustomerName = customer.Bezeichnung,
                                                                                                                                                                                                       .CustomerUID = customer.KundeUID,
                                                                                                                                                                                                       .PostCode = customer.PLZ,
                                                                                                                                                                                                       .ReferencePartnerName = " [Kunde] ",
                                                                                                                                                                                                       .ReferencePartnerUID = Nothing
                                                                                                                                                                                                       }).Distinct().ToList()

            ' The inner joins leave out partners without any contact row, and customers without
            ' partners can only appear through the first query. Grouping by partner gives one
            ' result per partner, even when several of its contact rows match, and the first row
            ' of each group supplies the fields. For example, a partner with three contacts, two
            ' of which match, yields one entry.
            Dim searchResult = (
                From customer In context.KundenSet
                Join contactPartner In context.AnsprechpartnerSet On customer.KundeUID Equals contactPartner.KundeUID
                Join contact In context.AnsprechpartnerKontakteSet On contactPartner.AnsprechpartnerUID Equals contact.AnsprechpartnerUID
                Where customer.Bezeichnung.Contains(SearchString) Or contactPartner.Rufname.Contains(SearchString) Or contactPartner.Nachname.Contains(SearchString) Or contactPartner.Vorname.Contains(SearchString) Or context.GetCleanInternationalTelefone(contact.Kontakt).Contains(SearchString) Or contact.Kontakt.Contains(SearchString) Or customer.PLZ.Contains(SearchString) Or customer.Ort.Contains(SearchString)
                Group By contactPartner.AnsprechpartnerUID Into Group) _
                .Select(Function(s) New SupportCustomerSearchResult() With {
                                 .City = s.Group.FirstOrDefault.customer.Ort,
                                 .CustomerName = s.Group.FirstOrDefault.customer.Bezeichnung,
                                 .CustomerUID = s.Group.FirstOrDefault.customer.KundeUID,
                                 .PostCode = s.Group.FirstOrDefault.customer.PLZ,
                                 .ReferencePartnerName = s.Group.FirstOrDefault.contactPartner.Rufname,
                                 .ReferencePartnerUID = s.Group.FirstOrDefault.contactPartner.AnsprechpartnerUID
                                 }) _
                .Distinct() _
                .ToList()

            ' The customer-only matches are placed after the partner matches, and no duplicate
            ' check is made between the two lists.
            searchResult.AddRange(result)

            Return searchResult
        End Using
    End Function
End Class
End Namespace
