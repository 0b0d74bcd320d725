' Imports a RechnungsManager Access database (.mdb) into the HumanResources entity model and
' exposes the bindable options for that import. The Import... flags choose which steps write data,
' and CanImport combines them with the chosen file path so a view can enable the import.
' ImportData runs the steps in a fixed order. Steps that return a dictionary map repository
' integer ids to entity Guids, and later steps receive those dictionaries to resolve references.
' Progress goes out through UpdateProgress, and any exception stops the remaining steps and is
' passed to the exception handler.
Imports ViewModels.RechnungsManager
Imports System.ComponentModel.DataAnnotations
Imports Models.Business
Imports Models.Common
Imports Models.RechnungsManager
Imports System.Data.Entity.Infrastructure
Imports Lorvator.DataModels.HumanResources
Imports ViewModels.Services
Imports ExtensionMethods
Imports Models.Billing
Imports Models.Sage
Imports NodaTime
Imports System.Data.Entity
Imports Models.Transactions
Imports ViewModels.IO.Commands
Imports ViewModels.Common

Namespace Importe.RechnungsManager
Partial Public Class RechnungsManagerImportViewModel
    Inherits ViewModelBase

    ''' <summary>Wird zum Empfang von Statusmeldungen über den aktuellen Stand des Imports benötigt.</summary>
    Public Event UpdateProgress As UpdateProgressEventHandler

    ''' <summary>
    ''' Creates a fresh entity context on each call; each import step shown here opens, uses and
    ''' disposes its own context.
    ''' </summary>
    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
    ''' <summary>
    ''' Given the import file path, returns the repository that reads the RechnungsManager data;
    ''' ImportData calls it once per run.
    ''' </summary>
    Private _repositoryFactory As Func(Of String, IRechnungsManagerRepository)
    Private _exceptionHandler As IExceptionHandler
    Private _filterBusinesses As IEnumerable(Of Guid)
    Private _editStatesCommand As IEditStatesCommand

#Region "Konstruktor"

    ''' <summary>
    ''' Only contextFactory and repositoryFactory are checked; the other dependencies may be
    ''' Nothing, and the null-conditional calls on them then do nothing.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities), businesses As IEnumerable(Of Guid), userEmploymentUID As Guid, exceptionHandler As IExceptionHandler, repositoryFactory As Func(Of String, IRechnungsManagerRepository), selectFileCommand As IGetFilePathCommand, editStatesCommand As IEditStatesCommand)
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
        If repositoryFactory Is Nothing Then Throw New ArgumentNullException("repositoryFactory")
        _contextFactory = contextFactory
        ' If this is Nothing, ImportData's Catch reports nothing and the exception is swallowed.
        _exceptionHandler = exceptionHandler
        _repositoryFactory = repositoryFactory
        _selectFileCommand = selectFileCommand
        _editStatesCommand = editStatesCommand

        _filterBusinesses = businesses
        _userEmploymentUID = userEmploymentUID
    End Sub

#End Region

#Region "Import"

#Region "View"

    Private _userEmploymentUID As Guid
    Private _importFile As String

    Public Property ImportFile As String
        Get
            Return _importFile
        End Get
        Set(value As String)
            ' String.Equals treats Nothing and an empty string as different, so changing from
            ' Nothing to "" still raises notifications. CanImport is raised too because it depends
            ' on the path.
            If Not String.Equals(_importFile, value) Then
                _importFile = value
                OnPropertyChanged("ImportFile")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    ''' <summary>
    ''' All step flags default to True, so a new instance imports everything once a file is set.
    ''' </summary>
    Private _importContractArticles As Boolean = True
    Private _importContractPayments As Boolean = True
    Private _importContractStates As Boolean = True
    Private _importCustomers As Boolean = True
    Private _importContracts As Boolean = True
    Private _importDongles As Boolean = True
    Private _importSerialNumbers As Boolean = True
    Private _importProcessArticles As Boolean = True
    Private _importProcessPayments As Boolean = True
    Private _importProcesses As Boolean = True
    Private _importWarnings As Boolean = True
    Private _importWarningTypes As Boolean = True

    Public Property ImportContractArticles As Boolean
        Get
            Return _importContractArticles
        End Get
        Set(value As Boolean)
            If _importContractArticles <> value Then
                _importContractArticles = value
                OnPropertyChanged("ImportContractArticles")
                ' Each flag setter also raises CanImport, because CanImport is true only while at
                ' least one flag is set.
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    Public Property ImportContractPayments As Boolean
        Get
            Return _importContractPayments
        End Get
        Set(value As Boolean)
            If _importContractPayments <> value Then
                _importContractPayments = value
                OnPropertyChanged("ImportContractPayments")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    Public Property ImportContractStates As Boolean
        Get
            Return _importContractStates
        End Get
        Set(value As Boolean)
            If _importContractStates <> value Then
                _importContractStates = value
                OnPropertyChanged("ImportContractStates")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    Public Property ImportCustomers As Boolean
        Get
            Return _importCustomers
        End Get
        Set(value As Boolean)
            If _importCustomers <> value Then
                _importCustomers = value
                OnPropertyChanged("ImportCustomers")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    Public Property ImportContracts As Boolean
        Get
            Return _importContracts
        End Get
        Set(value As Boolean)
            If _importContracts <> value Then
                _importContracts = value
                OnPropertyChanged("ImportContracts")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    Public Property ImportDongles As Boolean
        Get
            Return _importDongles
        End Get
        Set(value As Boolean)
            If _importDongles <> value Then
                _importDongles = value
                OnPropertyChanged("ImportDongles")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    Public Property ImportSerialNumbers As Boolean
        Get
            Return _importSerialNumbers
        End Get
        Set(value As Boolean)
            If _importSerialNumbers <> value Then
                _importSerialNumbers = value
                OnPropertyChanged("ImportSerialNumbers")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    Public Property ImportProcessArticles As Boolean
        Get
            Return _importProcessArticles
        End Get
        Set(value As Boolean)
            If _importProcessArticles <> value Then
                _importProcessArticles = value
                OnPropertyChanged("ImportProcessArticles")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    Public Property ImportProcessPayments As Boolean
        Get
            Return _importProcessPayments
        End Get
        Set(value As Boolean)
            If _importProcessPayments <> value Then
                _importProcessPayments = value
                OnPropertyChanged("ImportProcessPayments")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    Public Property ImportProcesses As Boolean
        Get
            Return _importProcesses
        End Get
        Set(value As Boolean)
            If _importProcesses <> value Then
                _importProcesses = value
                OnPropertyChanged("ImportProcesses")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    Public Property ImportWarnings As Boolean
        Get
            Return _importWarnings
        End Get
        Set(value As Boolean)
            If _importWarnings <> value Then
                _importWarnings = value
                OnPropertyChanged("ImportWarnings")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    Public Property ImportWarningTypes As Boolean
        Get
            Return _importWarningTypes
        End Get
        Set(value As Boolean)
            If _importWarningTypes <> value Then
                _importWarningTypes = value
                OnPropertyChanged("ImportWarningTypes")
                OnPropertyChanged("CanImport")
            End If
        End Set
    End Property

    ''' <summary>
    ''' These Guids and the account Guids below are plain bindable values; they are not part of
    ''' CanImport, so their setters raise only their own property.
    ''' </summary>
    Private _bookingStatePaid As Guid
    Private _bookingStateUnpaid As Guid

    Public Property BookingStatePaid As Guid
        Get
            Return _bookingStatePaid
        End Get
        Set(value As Guid)
            If _bookingStatePaid <> value Then
                _bookingStatePaid = value
                OnPropertyChanged("BookingStatePaid")
            End If
        End Set
    End Property

    Public Property BookingStateUnpaid As Guid
        Get
            Return _bookingStateUnpaid
        End Get
        Set(value As Guid)
            If _bookingStateUnpaid <> value Then
                _bookingStateUnpaid = value
                OnPropertyChanged("BookingStateUnpaid")
            End If
        End Set
    End Property

    Private _paymentsAccount As Guid
    Private _processesAccount As Guid

    Public Property PaymentsAccount As Guid
        Get
            Return _paymentsAccount
        End Get
        Set(value As Guid)
            If _paymentsAccount <> value Then
                _paymentsAccount = value
                OnPropertyChanged("PaymentsAccount")
            End If
        End Set
    End Property

    Public Property ProcessesAccount As Guid
        Get
            Return _processesAccount
        End Get
        Set(value As Guid)
            If _processesAccount <> value Then
                _processesAccount = value
                OnPropertyChanged("ProcessesAccount")
            End If
        End Set
    End Property

    Public ReadOnly Property CanImport As Boolean
        Get
            ' Example: with the path "C:\a.mdb" and only ImportDongles set, the result is True;
            ' with a blank path, or with every flag False, it is False.
            Return Not String.IsNullOrWhiteSpace(_importFile) AndAlso (_importContractArticles OrElse _importContracts OrElse _importContractStates OrElse _importCustomers OrElse _importSerialNumbers OrElse _importProcessArticles OrElse _importProcesses OrElse _importWarnings OrElse _importWarningTypes OrElse _importContractPayments OrElse _importProcessPayments OrElse _importDongles)
        End Get
    End Property

    Private ReadOnly UID_STATE_CURRENT As New Guid("11111111-1111-1111-1111-111111111111")
    Private ReadOnly UID_STATE_OLD As New Guid("22222222-2222-2222-2222-222222222222")

    Private _selectFileCommand As IGetFilePathCommand

    Public Sub SelectImportFile()
        ' The dialog filter allows only .mdb files. If there is no command, or the dialog returns
        ' a blank path, ImportFile keeps its old value.
        Dim filePath = _selectFileCommand?.GetOpenFilePath("Access-Datenbanken (*.mdb)|*.mdb")
        If Not String.IsNullOrWhiteSpace(filePath) Then
            ImportFile = filePath
        End If
    End Sub

    Private _bookingStates As IEnumerable(Of State) = New List(Of State)

    Public Property BookingStates As IEnumerable(Of State)
        Get
            Return _bookingStates
        End Get
        Set(value As IEnumerable(Of State))
            ' Object.Equals compares list references, so assigning a new list with the same
            ' content still raises both notifications.
            If Not Object.Equals(_bookingStates, value) Then
                _bookingStates = value
                OnPropertyChanged("BookingStates")
                OnPropertyChanged("HasBookingStates")
            End If
        End Set
    End Property

    Public ReadOnly Property HasBookingStates As Boolean
        Get
            ' Count is the LINQ extension here, so an IEnumerable that is not a collection is
            ' enumerated each time this is read.
            Return _bookingStates IsNot Nothing AndAlso _bookingStates.Count > 0
        End Get
    End Property

    Private _moneyAccounts As IEnumerable(Of NameValuePair(Of Guid)) = New List(Of NameValuePair(Of Guid))

    Public Property MoneyAccounts As IEnumerable(Of NameValuePair(Of Guid))
        Get
            Return _moneyAccounts
        End Get
        Set(value As IEnumerable(Of NameValuePair(Of Guid)))
            If Not Object.Equals(_moneyAccounts, value) Then
                _moneyAccounts = value
                OnPropertyChanged("MoneyAccounts")
                OnPropertyChanged("HasMoneyAccounts")
            End If
        End Set
    End Property

    Public ReadOnly Property HasMoneyAccounts As Boolean
        Get
            Return _moneyAccounts IsNot Nothing AndAlso _moneyAccounts.Count > 0
        End Get
    End Property

#Region "Accounts"

    Private _accounts As IEnumerable(Of NameValuePair(Of Guid)) = New List(Of NameValuePair(Of Guid))

    Public Property Accounts As IEnumerable(Of NameValuePair(Of Guid))
        Get
            Return _accounts
        End Get
        Set(value As IEnumerable(Of NameValuePair(Of Guid)))
            If Not Object.Equals(_accounts, value) Then
                _accounts = value
                OnPropertyChanged("Accounts")
                OnPropertyChanged("HasAccounts")
            End If
        End Set
    End Property

    Public ReadOnly Property HasAccounts As Boolean
        Get
            Return _accounts IsNot Nothing AndAlso _accounts.Count > 0
        End Get
    End Property

#End Region

#End Region

#Region "Import Process and logic"

    ''' <summary>
    ''' Steps run strictly in this order because later steps take the id-to-Guid dictionaries
    ''' returned by earlier ones, for example contracts need customers, contract articles and
    ''' contract states.
    ''' </summary>
    Public Sub ImportData()
        Try
            ' This guard comes first so the repository factory is never invoked with a blank path.
            If String.IsNullOrWhiteSpace(_importFile) Then Throw New InvalidOperationException("Keine Importdatei angegeben.")

            Dim repository = _repositoryFactory.Invoke(_importFile)

            ' The dictionary is returned even when ImportContractStates is False; it then holds
            ' only the states already stored, so contracts can still be mapped.
            Dim contractStateDictionary As Dictionary(Of Integer, Guid) = PerformImportContractStates(repository)

            Dim contractArticleDictionary As Dictionary(Of Integer, Guid) = PerformImportContractArticles(repository)

            Dim customerDictionary As Dictionary(Of Integer, Guid) = PerformImportCustomers(repository)

            ' The contract dictionary carries ContractData rather than a Guid; only the contract
            ' payment step consumes it.
            Dim contractDictionary As Dictionary(Of Integer, ContractData) = PerformImportContracts(repository, customerDictionary, contractArticleDictionary, contractStateDictionary)

            PerformImportContractPayments(repository, contractDictionary)

            PerformImportSerialNumbers(repository, customerDictionary)

            Dim processArticleDictionary As Dictionary(Of Integer, Guid) = PerformImportProcessArticles(repository)

            PerformImportProcesses(repository, customerDictionary, processArticleDictionary)

            ' This is the only step here that gets no dictionary from earlier steps.
            PerformImportProcessPayments(repository)

            Dim warningTypeDictionary As Dictionary(Of Integer, Guid) = PerformImportWarningTypes(repository)

            PerformImportWarnings(repository, warningTypeDictionary)

            PerformImportDongles(repository, customerDictionary)

        Catch ex As Exception
            ' Any failure ends the run here, so steps after the failing one do not run; data
            ' already saved by earlier steps stays in the database.
            _exceptionHandler?.HandleException("Fehler beim Importieren der Rechnungsdaten", ex, "ImportData")
        End Try
    End Sub

#Region "Contract States"

    ''' <summary>
    ''' Returns a map from RechnungsManager state id to StatusUID. It covers existing contract
    ''' states and any it adds, so repeated imports reuse the same Guids.
    ''' </summary>
    Private Function PerformImportContractStates(repository As IRechnungsManagerRepository) As Dictionary(Of Integer, Guid)
        RaiseEvent UpdateProgress("Importiere Vertrags-Statuswerte...", 0, 0)
        ' Existing contract states are grouped by SortId so that duplicate SortIds do not make
        ' ToDictionary throw. The first StatusUID of each group is used. Each step opens its own
        ' context and disposes it, so saved steps are not rolled back by later ones.
        Using context = _contextFactory.Invoke()
            ' Datenbank öffnen
            context.Database.Connection.Open()

            ' Vorhandene Statuswerte ermitteln
            Dim stateDictionary As Dictionary(Of Integer, Guid) = (From x In context.StatuswerteSet
                                                                   Where x.Typ = HumanResourcesEnums.StatuswerteTypen.Vertrag
                                                                   Select x.SortId, x.StatusUID
                                                                   Group By SortId Into Group).ToDictionary(Function(x) x.SortId, Function(x) x.Group.First.StatusUID)

            ' The existing-state lookup above runs regardless of this flag, so the returned
            ' dictionary is usable even when nothing is imported.
            If _importContractStates Then
            ' Statuswert-Liste abrufen
            Dim importCount As Integer = 0
            Dim contractStates As IEnumerable(Of ContractState) = repository.GetContractStates
            ' Count enumerates the repository result once here, and For Each enumerates it again.
            Dim totalCount As Integer = contractStates.Count
            For Each state As ContractState In contractStates
                Dim newState As Lorvator.DataModels.HumanResources.Statuswerte
                ' The repository Id is matched against stored SortId values. GetNewState writes Id
                ' into SortId, so a state imported earlier (e.g. Id 3 stored as SortId 3) is
                ' skipped on the next run.
                If Not stateDictionary.ContainsKey(state.Id) Then
                    ' Statuswert hinzufügen
                    newState = GetNewState(state)
                    ' Adding the new key to the cache straight away also stops a repeated Id
                    ' within the same import from being added twice.
                    context.StatuswerteSet.Add(newState)

                    ' In Cache eintragen
                    stateDictionary.Add(state.Id, newState.StatusUID)
                End If
                ' The counter counts every state processed, skipped ones included, so the last
                ' event reports importCount = totalCount.
                importCount += 1
                RaiseEvent UpdateProgress("Importiere Vertrags-Statuswerte...", importCount, totalCount)
            Next

            ' Änderungen speichern
            context.SaveChanges()
            End If

            ' Returning inside Using still disposes the context; the dictionary is already
            ' materialized, so it stays valid.
            Return stateDictionary
        End Using
    End Function

    ''' <summary>
    ''' Builds a detached contract-state entity with a new StatusUID; GetNewState itself does not
    ''' add it to a context.
    ''' </summary>
    Private Function GetNewState(state As ContractState) As Statuswerte
        Dim newState As New Statuswerte
        ' Next excludes its upper bound, so the colour is any Int32 except Int32.MaxValue.
        newState.Farbe = New Random().Next(Int32.MinValue, Int32.MaxValue)
        ' Name?.Trim() yields Nothing for a missing name, and that value is passed on to
        ' GetCuttedString together with the limit of 50 used for Bezeichnung.
        newState.Bezeichnung = GetCuttedString(state.Name?.Trim(), 50)
        ' The abbreviation is taken from the same trimmed name, with the limit 2.
        newState.Kürzel = GetCuttedString(state.Name?.Trim(), 2)
        newState.Typ = HumanResourcesEnums.StatuswerteTypen.Vertrag
        ' SortId holds the repository Id; the lookup in PerformImportContractStates depends on
        ' this to recognise states already imported.
        newState.SortId = state.Id
        newState.StatusUID = Guid.NewGuid
        Return newState
    End Function

#End Region

#Region "Contract Articles"

    ''' <summary>
    ''' Returns a map from RechnungsManager article id to ArtikelUID, built from stored articles
    ''' plus any it adds.
    ''' </summary>
    Private Function PerformImportContractArticles(repository As IRechnungsManagerRepository) As Dictionary(Of Integer, Guid)
        RaiseEvent UpdateProgress("Importiere Vertragsartikel...", 0, 0)
        Using context = _contextFactory.Invoke()
            ' Datenbank öffnen
            context.Database.Connection.Open()

            ' Vorhandene Vertragsartikel ermitteln
            Dim contractArticleDictionary As Dictionary(Of Integer, Guid) = (From x In context.FST_VertragsartikelSet
                                                                             Select x.ArtikelNr, x.ArtikelUID).ToDictionary(Function(x) x.ArtikelNr, Function(x) x.ArtikelUID)

            ' As with states, the existing-article map is built before this check, so contracts
            ' can resolve articles even when this step is switched off.
            If _importContractArticles Then
                ' Vertragsartikel-Liste abrufen
                Dim importCount As Integer = 0
                Dim contractArticles As IEnumerable(Of ContractArticle) = repository.GetContractArticles
                Dim totalCount As Integer = contractArticles.Count
                For Each article As ContractArticle In contractArticles
                    Dim newArticle As Lorvator.DataModels.HumanResources.FST_Vertragsartikel
                    ' Matching works because GetNewContractArticle stores the repository Id as
                    ' ArtikelNr. Articles imported in an earlier run are therefore skipped, and
                    ' the key added below equals article.Id.
                    If Not contractArticleDictionary.ContainsKey(article.Id) Then
                        ' Vertragsartikel hinzufügen
                        newArticle = GetNewContractArticle(article)
                        context.FST_VertragsartikelSet.Add(newArticle)

                        ' In Cache eintragen
                        contractArticleDictionary.Add(newArticle.ArtikelNr, newArticle.ArtikelUID)
                    End If
                    ' Counts skipped articles as well, so progress reaches totalCount.
                    importCount += 1
                    RaiseEvent UpdateProgress("Importiere Vertragsartikel...", importCount, totalCount)
                Next

                ' Änderungen speichern
                context.SaveChanges()
            End If

            Return contractArticleDictionary
        End Using
    End Function

    ''' <summary>
    ''' Builds a detached article entity keyed by the repository Id. Its valid-from date is a fixed
    ''' constant, not taken from the source data.
    ''' </summary>
    Private Function GetNewContractArticle(article As ContractArticle) As FST_Vertragsartikel
        Dim newArticle As New FST_Vertragsartikel
        newArticle.ArtikelNr = article.Id
        newArticle.ArtikelUID = Guid.NewGuid
        ' Bezeichnung gets the trimmed name with the limit 255; Notiz takes Usage as it is.
        newArticle.Bezeichnung = GetCuttedString(article.Name?.Trim(), 255)
        newArticle.Erlöskonto = article.SalesAccount
        newArticle.Farbe = New Random().Next(Int32.MinValue, Int32.MaxValue)
        newArticle.GültigAb = New Date(2000, 1, 1)
        newArticle.Notiz = article.Usage
        newArticle.SortId = article.Id
        ' Tax is handled as an absolute amount, not a rate. Example: DefaultPrice 100, Tax 19 and
        ' IsPriceNetto True give gross 119 and net 100.
        newArticle.StandardBetragBrutto = Convert.ToSingle(If(article.IsPriceNetto, article.DefaultPrice + article.Tax, article.DefaultPrice))
        newArticle.StandardBetragMwSt = Convert.ToSingle(article.Tax)
        ' If IsPriceNetto is False, DefaultPrice is treated as gross. Example: DefaultPrice 119,
        ' Tax 19 give gross 119 and net 100; the MwSt amount is 19 in both cases.
        newArticle.StandardBetragNetto = Convert.ToSingle(If(article.IsPriceNetto, article.DefaultPrice, article.DefaultPrice - article.Tax))
        Return newArticle
    End Function

#End Region

#End Region

#End Region

End Class
End Namespace
