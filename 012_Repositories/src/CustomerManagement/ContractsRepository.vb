' Keeps an in-memory unit of work for Contract objects on top of the stored contract rows in
' VerträgeSet. Add, MarkAsChanged and Delete only record contracts in two pending sets, and
' nothing reaches the database until SaveChanges runs. Reads merge both sources, and a pending
' object takes the place of any stored row with the same ContractUID. SaveChanges updates stored
' rows from the changed set, inserts the new set, saves, and then empties both sets. The pending
' state therefore lasts as long as the repository instance.
Imports ExtensionMethods
Imports Models.CustomerManagement
Imports Models.Enums
Imports Models.TableDependencyMetaData

Namespace CustomerManagement
    Partial Public Class ContractsRepository
        Implements IContractsRepository


        ''' <summary>
        ''' Called once per read or save, and each context is disposed when that method ends, so no
        ''' entity tracking carries over from one call to the next.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

        Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            ' Fails at construction, since every read and save depends on the factory.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Contracts that were loaded earlier and then edited or soft-deleted; SaveChangedContracts
        ''' writes them as updates. Membership uses Contract's own equality.
        ''' </summary>
        Private ReadOnly _changedContracts As New HashSet(Of Contract)
        ''' <summary>
        ''' Contracts that are not yet stored; SaveNewContracts inserts them. A contract in both
        ''' sets is only inserted, never updated.
        ''' </summary>
        Private ReadOnly _newContracts As New HashSet(Of Contract)

        Public Sub Add(contract As Contract) Implements IContractsRepository.Add
            If contract Is Nothing Then Exit Sub
            ' Null and already-pending contracts are ignored, so repeated adds still insert a
            ' single row.
            If _newContracts.Contains(contract) Then Exit Sub

            _newContracts.Add(contract)
        End Sub

        ''' <summary>
        ''' A contract that was never saved is dropped from both pending sets, so no row is written
        ''' for it. A stored contract is soft-deleted by setting IsDeleted, which the update writes
        ''' to Storno.
        ''' </summary>
        Public Sub Delete(contract As Contract) Implements IContractsRepository.Delete
            If contract Is Nothing Then Exit Sub

            If _newContracts.Contains(contract) Then
                _newContracts.Remove(contract)
                _changedContracts.Remove(contract)
                Exit Sub
            End If

            contract.IsDeleted = True
            MarkAsChanged(contract)
        End Sub

        Public Sub MarkAsChanged(contract As Contract) Implements IContractsRepository.MarkAsChanged
            If contract Is Nothing Then Exit Sub
            If _changedContracts.Contains(contract) Then Exit Sub

            _changedContracts.Add(contract)
        End Sub

        Public Function GetContract(id As Guid) As Contract Implements IContractsRepository.GetContract
            ' Pending objects are searched first, so an unsaved edit or an unsaved new contract is
            ' returned instead of the stored row. A context is opened only when nothing pending
            ' matches, and the result is Nothing when neither source has the id.
            Dim result = (From x In _changedContracts.Union(_newContracts) Where x.ContractUID = id).FirstOrDefault
            If result Is Nothing Then
                Using dbContext = _contextFactory.Invoke
                    ' FirstOrDefault runs the query before the context is disposed.
                    result = (From x In GetContracts(dbContext) Where x.ContractUID = id).FirstOrDefault
                End Using
            End If
            Return result
        End Function


        Public Function GetCustomerContracts(customerId As Guid) As IEnumerable(Of Contract) Implements IContractsRepository.GetCustomerContracts
            Dim result As IEnumerable(Of Contract)
            Using dbContext = _contextFactory.Invoke
                dbContext.SetAsReadOnly

                Dim changedContractUIDs = From x In _changedContracts Select x.ContractUID
                ' ToList loads the rows while the context is still open, because the result is
                ' enumerated after disposal. Rows with a pending changed copy are left out so the
                ' in-memory version replaces them, and soft-deleted rows are dropped. For example,
                ' stored A and deleted B, plus pending edited A and new C, give the edited A and
                ' C.
                Dim dbContracts = (From x In GetContracts(dbContext) Where x.CustomerUID = customerId AndAlso Not changedContractUIDs.Contains(x.ContractUID) AndAlso Not x.IsDeleted).ToList
                ' This is a deferred query over the pending sets, so it reflects their contents
                ' when the caller enumerates the result, not when this method returns.
                Dim changedContracts = From x In _changedContracts.Union(_newContracts) Where x.CustomerUID = customerId AndAlso Not x.IsDeleted
                result = From x In dbContracts.Union(changedContracts) Select x
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Discards pending work without touching the database. In-memory contracts keep whatever
        ''' values were already set on them, including IsDeleted.
        ''' </summary>
        Public Sub ClearChanges() Implements IContractsRepository.ClearChanges
            _changedContracts.Clear()
            _newContracts.Clear()
        End Sub

        Public Sub SaveChanges() Implements IContractsRepository.SaveChanges
            Using context = _contextFactory.Invoke
                ' Opening the connection explicitly keeps one connection for both the update query
                ' and the save until the context is disposed.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Runs only if the save did not throw, so a failed save leaves the pending sets
                ' intact for another attempt.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages updates and inserts on a caller's context without saving or clearing. The caller
        ''' must then call context.SaveChanges and ClearChanges, or the same contracts are staged
        ''' again on the next save.
        ''' </summary>
        Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
            If _changedContracts.Count > 0 Then SaveChangedContracts(context)
            If _newContracts.Count > 0 Then SaveNewContracts(context)
        End Sub

        Private Sub SaveChangedContracts(context As Lorvator.DataModels.HumanResources.Entities)
            ' New contracts are excluded here because SaveNewContracts inserts them with all their
            ' fields.
            Dim changedContracts = (From x In _changedContracts.Except(_newContracts)).ToList
            Dim changedContractUIDs = (From x In changedContracts Select x.ContractUID)

            ' A single query fetches every row to update by UID. The entities are tracked, so the
            ' assignments below become updates when the context saves.
            Dim dbContracts = (From x In context.VerträgeSet Where changedContractUIDs.Contains(x.VertragUID)).ToList

            For Each changedContract In changedContracts
                Dim dbContract = (From x In dbContracts Where x.VertragUID = changedContract.ContractUID).FirstOrDefault
                ' A changed contract whose row no longer exists is skipped without error.
                If dbContract Is Nothing Then Continue For

                ' Customer, creator, creation time and UID are not copied, so they stay as first
                ' stored. Any new field must be mapped here, in SaveNewContracts and in
                ' GetContracts.
                dbContract.AusgegebenAm = changedContract.SentAt
                dbContract.BankverbindungUID = changedContract.BankConnectionUID
                dbContract.BetragBrutto = changedContract.AmountBrutto
                dbContract.BetragMwSt = changedContract.AmountTax
                dbContract.BetragNetto = changedContract.AmountNetto
                dbContract.BetriebUID = changedContract.CustomerAddressUID
                dbContract.Bezeichnung = changedContract.Name
                dbContract.Buchungsart = changedContract.BookingType
                dbContract.BrauchtRechnung = changedContract.NeedsBill
                dbContract.Debitor = changedContract.Debitor
                dbContract.Erlöskonto = changedContract.SalesAccount
                dbContract.Fälligkeitsmonat = changedContract.DeadlineMonth
                dbContract.Fälligkeitstag = changedContract.DeadlineDay
                dbContract.FirmaUID = changedContract.CustomerCompanyUID
                dbContract.GLKontoUID = changedContract.LorvatorAccountUID
                dbContract.GültigAb = changedContract.ValidFrom
                dbContract.GültigBis = changedContract.ValidTo
                dbContract.InklusivStundenFernwartung = changedContract.IncludedRemoteSupport
                dbContract.InklusivStundenTelefon = changedContract.IncludedTelefoneSupport
                dbContract.IntervallTyp = changedContract.IntervalType
                dbContract.Kreditor = changedContract.Creditor
                dbContract.ParentVertragUID = changedContract.ParentContractUID
                dbContract.RootVertragUID = changedContract.RootContractUID
                dbContract.SammelvertragUID = changedContract.BatchContractUID
                dbContract.SortId = changedContract.SortId
                dbContract.StatusUID = changedContract.StateUID
                dbContract.Storno = changedContract.IsDeleted
                dbContract.TypUID = changedContract.TypeUID
                dbContract.VertragNr = changedContract.Id
                dbContract.VertragPräfix = changedContract.IdPrefix
                dbContract.VertragSuffix = changedContract.IdSuffix
                dbContract.Verwendungszweck1 = changedContract.Usage1
                dbContract.Verwendungszweck2 = changedContract.Usage2
                dbContract.Zahltyp = changedContract.PaymentType
            Next

        End Sub

        Private Sub SaveNewContracts(context As Lorvator.DataModels.HumanResources.Entities)
            If _newContracts.Count = 0 Then Exit Sub

            ' Unlike the update, the insert also writes VertragUID, KundeUID, ErstellerUID and
            ' ErstelltAm. The object's ContractUID becomes the row's VertragUID, which GetContract
            ' later matches on.
            Dim dbContract = (From x In _newContracts Select New Lorvator.DataModels.HumanResources.Verträge With {
                .AusgegebenAm = x.SentAt,
                .BankverbindungUID = x.BankConnectionUID,
                .BetragBrutto = x.AmountBrutto,
                .BetragMwSt = x.AmountTax,
                .BetragNetto = x.AmountNetto,
                .BetriebUID = x.CustomerAddressUID,
                .Bezeichnung = x.Name,
                .Buchungsart = x.BookingType,
                .BrauchtRechnung = x.NeedsBill,
                .Debitor = x.Debitor,
                .Erlöskonto = x.SalesAccount,
                .ErstellerUID = x.CreatorUID,
                .ErstelltAm = x.CreatedAt,
                .Fälligkeitsmonat = x.DeadlineMonth,
                .Fälligkeitstag = x.DeadlineDay,
                .FirmaUID = x.CustomerCompanyUID,
                .GLKontoUID = x.LorvatorAccountUID,
                .GültigAb = x.ValidFrom,
                .GültigBis = x.ValidTo,
                .InklusivStundenFernwartung = x.IncludedRemoteSupport,
                .InklusivStundenTelefon = x.IncludedTelefoneSupport,
                .IntervallTyp = x.IntervalType,
                .Kreditor = x.Creditor,
                .KundeUID = x.CustomerUID,
                .ParentVertragUID = x.ParentContractUID,
                .RootVertragUID = x.RootContractUID,
                .SammelvertragUID = x.BatchContractUID,
                .SortId = x.SortId,
                .StatusUID = x.StateUID,
                .Storno = x.IsDeleted,
                .TypUID = x.TypeUID,
                .VertragNr = x.Id,
                .VertragPräfix = x.IdPrefix,
                .VertragSuffix = x.IdSuffix,
                .VertragUID = x.ContractUID,
                .Verwendungszweck1 = x.Usage1,
                .Verwendungszweck2 = x.Usage2,
                .Zahltyp = x.PaymentType
            })
            ' AddRange enumerates the projection once, and the rows are inserted when the context
            ' is saved.
            context.VerträgeSet.AddRange(dbContract)
        End Sub

        ''' <summary>
        ''' The stored rows as Contract items; the query runs when the caller enumerates it.
        ''' </summary>
        Private Function GetContracts(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of Contract)
            ' Because this stays an IQueryable, the callers' filters on CustomerUID and
            ' ContractUID run in the database instead of loading every row. Storno is read back as
            ' IsDeleted, the reverse of what the save methods write.
            Return context.VerträgeSet.Select(Function(x) New Contract With {
                .SentAt = x.AusgegebenAm,
                .BankConnectionUID = x.BankverbindungUID,
                .AmountBrutto = x.BetragBrutto,
                .AmountTax = x.BetragMwSt,
                .AmountNetto = x.BetragNetto,
                .CustomerAddressUID = x.BetriebUID,
                .Name = x.Bezeichnung,
                .BookingType = x.Buchungsart,
                .NeedsBill = x.BrauchtRechnung,
                .Debitor = x.Debitor,
                .SalesAccount = x.Erlöskonto,
                .CreatorUID = x.ErstellerUID,
                .CreatedAt = x.ErstelltAm,
                .DeadlineMonth = x.Fälligkeitsmonat,
                .DeadlineDay = x.Fälligkeitstag,
                .CustomerCompanyUID = x.FirmaUID,
                .LorvatorAccountUID = x.GLKontoUID,
                .ValidFrom = x.GültigAb,
                .ValidTo = x.GültigBis,
                .IncludedRemoteSupport = x.InklusivStundenFernwartung,
                .IncludedTelefoneSupport = x.InklusivStundenTelefon,
                .IntervalType = x.IntervallTyp,
                .Creditor = x.Kreditor,
                .CustomerUID = x.KundeUID,
                .ParentContractUID = x.ParentVertragUID,
                .RootContractUID = x.RootVertragUID,
                .BatchContractUID = x.SammelvertragUID,
                .SortId = x.SortId,
                .StateUID = x.StatusUID,
                .IsDeleted = x.Storno,
                .TypeUID = x.TypUID,
                .Id = x.VertragNr,
                .IdPrefix = x.VertragPräfix,
                .IdSuffix = x.VertragSuffix,
                .ContractUID = x.VertragUID,
                .Usage1 = x.Verwendungszweck1,
                .Usage2 = x.Verwendungszweck2,
                .PaymentType = x.Zahltyp})
        End Function

    End Class

End Namespace
