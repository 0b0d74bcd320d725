' Holds pending adds, edits and deletions of booking accounts in memory and merges them into each
' public read, so callers see unsaved changes before they reach the database. Reads open a
' short-lived context from the injected factory and query the account table. They drop stored rows
' whose ids are pending as changed or deleted, then append the matching pending items. SaveChanges
' applies the pending sets to one context in the order edits, deletions, inserts, writes them and
' clears them; ClearChanges discards them without writing.
Imports Lorvator.DataModels
Imports HumanResourcesEnums
Imports Models
Imports Models.Cashbook
Imports Models.Repositories

Namespace Cashbook
    Partial Public Class BookingAccountsRepository
        Implements IBookingAccountsRepository

        ' Fields
        Private _contextFactory As Func(Of HumanResources.Entities)

        ' Changes
        Private _changedAccounts As HashSet(Of BookingAccount) = New HashSet(Of BookingAccount)
        ''' <summary>
        ''' Deletions keep only ids, since removal needs just the key. The changed and new sets hold
        ''' the model objects themselves, so edits made to them after staging are still written on
        ''' save. Membership follows BookingAccount's own equality.
        ''' </summary>
        Private _deletedAccounts As HashSet(Of Guid) = New HashSet(Of Guid)
        Private _newAccounts As HashSet(Of BookingAccount) = New HashSet(Of BookingAccount)

        ' Constructors
        Public Sub New(contextFactory As Func(Of HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            Me._contextFactory = contextFactory
        End Sub

        ' Methods
        Public Sub Add(account As BookingAccount) Implements IBookingAccountsRepository.Add
            ' Nothing is ignored; the item stays pending until SaveChanges inserts it or
            ' ClearChanges drops it.
            If account Is Nothing OrElse Me._newAccounts.Contains(account) Then Return

            Me._newAccounts.Add(account)
        End Sub

        Public Sub Delete(account As BookingAccount) Implements IBookingAccountsRepository.Delete
            If account Is Nothing Then Return

            ' An account still pending as new never reached the store, so dropping it from the new
            ' set is enough; otherwise its id is queued for removal.
            If Me._newAccounts.Contains(account) Then
                Me._newAccounts.Remove(account)
            Else
                Me._deletedAccounts.Add(account.AccountUID)
            End If
            ' Any pending edit is discarded too, so the save does not update a row it is about to
            ' remove.
            Me._changedAccounts.Remove(account)
        End Sub

        Public Sub MarkAsChanged(account As BookingAccount) Implements IBookingAccountsRepository.MarkAsChanged
            ' Tracks the object, not a snapshot: its state at save time is what gets written.
            If account Is Nothing OrElse Me._changedAccounts.Contains(account) Then Return

            Me._changedAccounts.Add(account)
        End Sub

        Public Function GetAccount(id As Guid) As BookingAccount Implements IBookingAccountsRepository.GetAccount
            ' Pending edits take precedence: changed first, then new. The store is queried only
            ' when neither matches and the id is not pending deletion.
            Dim result = Me._changedAccounts.FirstOrDefault(Function(x) x.AccountUID = id)
            If result Is Nothing Then result = Me._newAccounts.FirstOrDefault(Function(x) x.AccountUID = id)

            If result Is Nothing AndAlso Not Me._deletedAccounts.Contains(id) Then
                Using context As HumanResources.Entities = Me._contextFactory.Invoke()
                    ' Builds a store query filtered by id; the result is Nothing when no row
                    ' matches.
                    result = Me.GetAccounts(context).FirstOrDefault(Function(x) x.AccountUID = id)
                End Using
            End If

            ' Nothing when the id is pending deletion or found nowhere.
            Return result
        End Function

        Public Function GetAccounts(query As IQuery(Of BookingAccount)) As IEnumerable(Of BookingAccount) Implements IBookingAccountsRepository.GetAccounts
            Dim result As IEnumerable(Of BookingAccount)

            If query Is Nothing Then
                ' A missing query yields an empty array rather than an exception.
                result = New BookingAccount(-1) {}
            Else
                Using context As HumanResources.Entities = Me._contextFactory.Invoke()
                    context.SetAsReadOnly()

                    ' Stored copies of changed or deleted accounts are hidden; changed ones are
                    ' added back from memory below.
                    Dim changedAndDeletedIds = Me._changedAccounts.Select(Function(x) x.AccountUID).Union(Me._deletedAccounts)
                    Dim accounts = Me.GetAccounts(context)

                    Dim convertedResult = accounts.Where(Function(x) Not changedAndDeletedIds.Contains(x.AccountUID))
                    ' The same expression filters both the store query and, through AsQueryable,
                    ' the pending items in memory, so one rule applies to both.
                    convertedResult = convertedResult.Where(query.AsExpression())

                    Dim changedAccounts = _changedAccounts.Union(_newAccounts)
                    Dim newResult = changedAccounts.Where(Function(x) Not _deletedAccounts.Contains(x.AccountUID))
                    newResult = newResult.AsQueryable().Where(query.AsExpression())

                    ' ToList runs the store query while the context is still open; pending items
                    ' follow the stored ones in the result.
                    Dim resultList = convertedResult.ToList()
                    resultList.AddRange(newResult)
                    result = resultList
                End Using
            End If

            Return result
        End Function

        Public Function GetAccounts(companies As IEnumerable(Of Guid), visibility As Sichtbarkeitslevel) As IList(Of BookingAccount) Implements IBookingAccountsRepository.GetAccounts
            ' An empty company list returns nothing, even accounts with an empty company id that
            ' would otherwise match any list.
            If companies Is Nothing OrElse companies.Count = 0 Then Return New BookingAccount(-1) {}
            ' The lambda becomes an expression over stored rows, so the filter runs in the
            ' database; the helper returns a List, which allows RemoveAll and AddRange below.
            Dim result = Me.GetAccounts(Function(x) (x.FirmaUID = Guid.Empty OrElse companies.Contains(x.FirmaUID)) AndAlso x.Sichtbarkeitslevel <= visibility)

            If Me._changedAccounts.Count > 0 OrElse Me._deletedAccounts.Count > 0 Then
                ' A HashSet makes each RemoveAll check a constant-time lookup.
                Dim changedAndDeletedIds = New HashSet(Of Guid)(Me._changedAccounts.Select(Function(x) x.AccountUID).Union(Me._deletedAccounts))
                result.RemoveAll(Function(x) changedAndDeletedIds.Contains(x.AccountUID))
            End If

            If Me._changedAccounts.Count > 0 OrElse Me._newAccounts.Count > 0 Then
                ' Restates the store filter over model properties: with companies {A}, a pending
                ' account of company B is left out, while one with an empty company and a level
                ' not above visibility is added.
                Dim filter As Func(Of BookingAccount, Boolean) =
                    Function(x) (x.CompanyUID = Guid.Empty OrElse companies.Contains(x.CompanyUID)) AndAlso
                                x.VisibilityLevel <= visibility
                result.AddRange(Me._changedAccounts.Where(filter))
                ' Deleted new accounts need no check here, since Delete removes them from the new
                ' set.
                result.AddRange(Me._newAccounts.Where(filter))
            End If

            Return result
        End Function

        ' Helper
        Private Function GetAccounts(query As Expressions.Expression(Of Func(Of HumanResources.Konten, Boolean))) As List(Of BookingAccount)
            Dim result As List(Of BookingAccount)

            ' Opens its own read-only context for one filtered load.
            Using context As HumanResources.Entities = Me._contextFactory.Invoke()
                context.SetAsReadOnly()

                result = Me.GetAccounts(context, query)
            End Using

            Return result
        End Function

        ''' <summary>
        ''' The stored rows as BookingAccount items; the query runs when the caller enumerates it.
        ''' </summary>
        Private Function GetAccounts(context As HumanResources.Entities) As IQueryable(Of BookingAccount)
            Return context.KontenSet.Select(Function(x) New BookingAccount With {
                .IsActive = x.Aktiv,
                .EvaluationType = x.Auswertungsberücksichtigung,
                .Name = x.Bezeichnung,
                .AccountUID = x.BuchungskontoUID,
                .DATEVAccount = x.DATEVKonto,
                .DATEVTaxKey = x.DATEVMwStSchlüssel,
                .ExportId = x.ExportNr,
                .Color = x.Farbe,
                .CompanyUID = x.FirmaUID,
                .LorvatorAccountId = x.GLKontoUID,
                .GroupUID = x.GruppeUID,
                .ImportId = x.ImportNr,
                .CategoryUID = x.KategorieUID,
                .AccountNumber = x.KontoNr,
                .Shortname = x.Kürzel,
                .Tax = x.MwSt,
                .TaxAccount = x.MwStKonto,
                .VisibilityLevel = x.Sichtbarkeitslevel,
                .SortId = x.SortId,
                .DefaultAmount = x.StandardBetrag,
                .DefaultEmploymentUID = x.Standardmitarbeiter,
                .DefaultType = x.StandardTyp,
                .SymbolUID = x.SymbolUID,
                .DayReportGroupUID = x.TagesberichtgruppeUID,
                .DayEvaluation = x.Tageslosung,
                .TimeSeriesObject = x.ZeitreihenObjekt})
        End Function

        Private Function GetAccounts(context As HumanResources.Entities, query As Expressions.Expression(Of Func(Of HumanResources.Konten, Boolean))) As List(Of BookingAccount)
            ' The filter runs on entity columns and yields ids, and the projection is then limited
            ' to those ids. Both steps compose into one store query, which ToList executes while
            ' the context is open.
            Dim ids = context.KontenSet.Where(query).Select(Function(x) x.BuchungskontoUID)
            Return GetAccounts(context).Where(Function(x) ids.Contains(x.AccountUID)).ToList
        End Function

        ' IChangeHandler Interface
        Public Sub ClearChanges() Implements IBookingAccountsRepository.ClearChanges
            ' Discards pending work without touching the store; SaveChanges calls this after the
            ' write.
            Me._changedAccounts.Clear()
            Me._deletedAccounts.Clear()
            Me._newAccounts.Clear()
        End Sub

        Public Sub SaveChanges() Implements IBookingAccountsRepository.SaveChanges
            ' With nothing pending, no context or connection is opened.
            If Me._changedAccounts.Count = 0 AndAlso Me._deletedAccounts.Count = 0 AndAlso Me._newAccounts.Count = 0 Then Return

            Using context As HumanResources.Entities = Me._contextFactory.Invoke()
                ' Opening the connection explicitly lets the helper queries and the final save
                ' share one open connection.
                context.Database.Connection.Open()

                Me.SaveChanges(context)
                context.SaveChanges()
                ' The pending sets are cleared only after the write returns; if
                ' context.SaveChanges throws, they remain for another attempt.
                Me.ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages the pending work onto a caller's context without saving or clearing it, so it can
        ''' be saved together with other changes; the caller must then call ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As HumanResources.Entities)
            If Me._changedAccounts.Count > 0 Then Me.SaveChangedAccounts(context)
            If Me._deletedAccounts.Count > 0 Then Me.SaveDeletedAccounts(context)
            If Me._newAccounts.Count > 0 Then Me.SaveNewAccounts(context)
        End Sub

        ' Helper
        Private Sub SaveChangedAccounts(context As HumanResources.Entities)
            Dim ids = Me._changedAccounts.Select(Function(x) x.AccountUID)
            ' Loads the tracked rows for all changed ids in one query, keyed by id for the loop.
            Dim accounts = context.KontenSet.Where(Function(x) ids.Contains(x.BuchungskontoUID)).ToDictionary(Function(x) x.BuchungskontoUID, Function(x) x)
            Dim account As HumanResources.Konten = Nothing
            For Each item In Me._changedAccounts
                ' A changed account whose row no longer exists is skipped silently. Every mapped
                ' column except the key is overwritten, and change tracking turns this into an
                ' update on save.
                If accounts.TryGetValue(item.AccountUID, account) Then
                    account.Aktiv = item.IsActive
                    account.Auswertungsberücksichtigung = item.EvaluationType
                    account.Bezeichnung = item.Name
                    account.DATEVKonto = item.DATEVAccount
                    account.DATEVMwStSchlüssel = item.DATEVTaxKey
                    account.ExportNr = item.ExportId
                    account.Farbe = item.Color
                    account.FirmaUID = item.CompanyUID
                    account.GLKontoUID = item.LorvatorAccountId
                    account.GruppeUID = item.GroupUID
                    account.ImportNr = item.ImportId
                    account.KategorieUID = item.CategoryUID
                    account.KontoNr = item.AccountNumber
                    account.Kürzel = item.Shortname
                    account.MwSt = item.Tax
                    account.MwStKonto = item.TaxAccount
                    account.Sichtbarkeitslevel = item.VisibilityLevel
                    account.SortId = item.SortId
                    account.StandardBetrag = item.DefaultAmount
                    account.Standardmitarbeiter = item.DefaultEmploymentUID
                    account.StandardTyp = item.DefaultType
                    account.SymbolUID = item.SymbolUID
                    account.TagesberichtgruppeUID = item.DayReportGroupUID
                    account.Tageslosung = item.DayEvaluation
                    account.ZeitreihenObjekt = item.TimeSeriesObject
                End If
            Next
        End Sub

        Private Sub SaveDeletedAccounts(context As HumanResources.Entities)
            ' Rows are loaded before RemoveRange marks them, so ids with no stored row are
            ' ignored.
            context.KontenSet.RemoveRange(context.KontenSet.Where(Function(x) Me._deletedAccounts.Contains(x.BuchungskontoUID)).ToList())
        End Sub

        Private Sub SaveNewAccounts(context As HumanResources.Entities)
            ' The projection is deferred and AddRange enumerates it, building one entity per
            ' pending account. Each entity keeps the model's AccountUID as its key and mirrors the
            ' read mapping in GetAccounts(context).
            Dim newAccounts = Me._newAccounts.Select(Function(x) New HumanResources.Konten() With {
                             .Aktiv = x.IsActive,
                             .Auswertungsberücksichtigung = x.EvaluationType,
                             .Bezeichnung = x.Name,
                             .BuchungskontoUID = x.AccountUID,
                             .DATEVKonto = x.DATEVAccount,
                             .DATEVMwStSchlüssel = x.DATEVTaxKey,
                             .ExportNr = x.ExportId,
                             .Farbe = x.Color,
                             .FirmaUID = x.CompanyUID,
                             .GLKontoUID = x.LorvatorAccountId,
                             .GruppeUID = x.GroupUID,
                             .ImportNr = x.ImportId,
                             .KategorieUID = x.CategoryUID,
                             .KontoNr = x.AccountNumber,
                             .Kürzel = x.Shortname,
                             .MwSt = x.Tax,
                             .MwStKonto = x.TaxAccount,
                             .Sichtbarkeitslevel = x.VisibilityLevel,
                             .SortId = x.SortId,
                             .StandardBetrag = x.DefaultAmount,
                             .Standardmitarbeiter = x.DefaultEmploymentUID,
                             .StandardTyp = x.DefaultType,
                             .SymbolUID = x.SymbolUID,
                             .TagesberichtgruppeUID = x.DayReportGroupUID,
                             .Tageslosung = x.DayEvaluation,
                             .ZeitreihenObjekt = x.TimeSeriesObject
                         })
            context.KontenSet.AddRange(newAccounts)
        End Sub

    End Class
End Namespace
