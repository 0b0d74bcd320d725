' Imports contracts and their payments from a RechnungsManager repository into the HumanResources
' entity context. PerformImportContracts matches source contracts to stored ones by contract
' number. It inserts new contracts, each with an optional contract item and note, or overwrites
' the fields of existing ones. It returns the number-to-UID map that PerformImportContractPayments
' then needs to attach payments to contracts. Both imports write through a context from
' _contextFactory that is saved, disposed and replaced once a counter of records reaches 250, with
' a final save after the loop.
Imports Lorvator.DataModels
Imports Models.RechnungsManager
Imports DevExpressHelpers
Imports System.Data.Entity
Imports ViewModels.RechnungsManager

Namespace Importe.RechnungsManager
Partial Public Class RechnungsManagerImportViewModel
    Inherits ViewModelBase

#Region "Events"

#End Region

#Region "Fields"

#End Region

#Region "Import Contracts"

    ''' <summary>
    ''' Returns the existing-contract map extended with each contract created here. When
    ''' _importContracts is False nothing is written and the map holds only stored contracts. Source
    ''' contracts whose CustomerId is not a key of customers are skipped without an insert, yet
    ''' still count toward the batch counter and progress.
    ''' </summary>
    Private Function PerformImportContracts(
        repository As IRechnungsManagerRepository,
        customers As Dictionary(Of Integer, Guid),
        articles As Dictionary(Of Integer, Guid),
        states As Dictionary(Of Integer, Guid)
    ) As Dictionary(Of Integer, ContractData)
        RaiseEvent UpdateProgress("Importiere Verträge...", 0, 0)

        Dim existing As Dictionary(Of Integer, ContractData) = GetExistingContracts()

        If _importContracts Then

            Dim contracts As IEnumerable(Of Contract) = repository.GetContracts()
            Dim contractCount = contracts.Count()

            Dim saveCounter = 0
            Dim step1Counter = 0

            Dim context As HumanResources.Entities = _contextFactory.Invoke
            Try
            Dim dbContracts As List(Of HumanResources.Verträge) = context.VerträgeSet.Select(Function(x) x).ToList

            For Each contract In contracts

                ' A StateId without a mapping yields Nothing, so the contract is stored without a
                ' status instead of failing.
                Dim stateUid As Guid? = If(states.ContainsKey(contract.StateId), states(contract.StateId), CType(Nothing, Guid?))

                ' The contract number is the match key. A number repeated in the source is
                ' inserted once and updated by its later occurrences, because the first insert is
                ' added to existing.
                If existing.ContainsKey(contract.ContractNumber) = False Then

                    If customers.ContainsKey(contract.CustomerId) Then

                        Dim newContract As HumanResources.Verträge =
                            GetNewContract(contract, customers(contract.CustomerId), stateUid)

                        context.VerträgeSet.Add(newContract)
                        ' Also added to dbContracts, so a later source row with the same number
                        ' finds this entity in the update branch before the next save.
                        dbContracts.Add(newContract)

                        existing.Add(newContract.VertragNr,
                                     New ContractData With {.ContractUID = newContract.VertragUID, .CustomerUID = newContract.KundeUID})

                        ' Only contracts whose ArticleId maps to an article get a contract item,
                        ' and the item counts as one more record toward the batch.
                        If articles.ContainsKey(contract.ArticleId) Then
                            context.VertragsobjekteSet.Add(GetNewContractItem(articles(contract.ArticleId), newContract))
                            saveCounter += 1
                        End If

                        If String.IsNullOrWhiteSpace(contract.Note) = False Then
                            context.NotizenSet.Add(GetNewContractNote(newContract.VertragUID, contract.Note))
                            saveCounter += 1
                        End If

                    End If

                Else ' Update contract

                    ' Each contract number in existing must also be found in dbContracts.
                    ' dbContracts is the snapshot taken at the last batch save plus the contracts
                    ' added since then.
                    Dim dbContract = dbContracts.First(Function(x) x.VertragNr = contract.ContractNumber)
                    ' The stored customer UID is passed back in, so an update keeps the contract's
                    ' customer even if the source CustomerId differs.
                    UpdateContract(dbContract, contract, dbContract.KundeUID, stateUid)

                End If

                ' Counted per source contract, whether inserted, updated or skipped. A new
                ' contract with item and note therefore adds three.
                saveCounter += 1

                If saveCounter >= 250 Then
                    context.SaveChanges()
                    ' Entities of the disposed context are no longer tracked. dbContracts is
                    ' reloaded from the new context so that updates made to its entities are
                    ' written by the next SaveChanges.
                    context.Dispose()
                    context = _contextFactory.Invoke

                    saveCounter = 0

                    dbContracts = context.VerträgeSet.Select(Function(x) x).ToList
                End If

                step1Counter += 1
                RaiseEvent UpdateProgress("Importiere Verträge...", step1Counter, contractCount)

            Next

            ' Saves the last partial batch. The Finally disposes whichever context is current,
            ' since each earlier one was disposed at its batch save.
            context.SaveChanges()
            Finally
                context.Dispose()
            End Try

        End If

        Return existing

    End Function

    ''' <summary>
    ''' AsEnumerable moves the grouping into memory after only three columns are loaded. Grouping by
    ''' VertragNr and taking the first row of each group keeps duplicate contract numbers in the
    ''' database from making ToDictionary throw.
    ''' </summary>
    Private Function GetExistingContracts() As Dictionary(Of Integer, ContractData)

        Using context As HumanResources.Entities = _contextFactory.Invoke()

            context.SetAsReadOnly

            Return context.VerträgeSet _
                    .Select(Function(x) New With {x.VertragNr, x.VertragUID, x.KundeUID}) _
                    .AsEnumerable() _
                    .GroupBy(Function(x) x.VertragNr, Function(VertragNr, items) New With {VertragNr, .Group = items}) _
                    .ToDictionary(Function(x) x.VertragNr,
                                  Function(x) New ContractData With {.ContractUID = x.Group.First.VertragUID, .CustomerUID = x.Group.First.KundeUID})

        End Using

    End Function

    ''' <summary>
    ''' Amount is read as net when IsNettoAmount is set, otherwise as gross. With Amount 100 and
    ''' TaxAmount 19, a net contract stores gross 119 and net 100, a gross one stores gross 100 and
    ''' net 81. Values are narrowed to Single. Due month and SortId are fixed at 1. Bank usage texts
    ''' are trimmed, with Nothing staying Nothing through ?., and passed to GetCuttedString with a
    ''' limit of 50.
    ''' </summary>
    Private Function GetNewContract(contract As Contract, customerId As Guid, state As Guid?) As HumanResources.Verträge

        Return New HumanResources.Verträge With {
            .AusgegebenAm = contract.StartDate,
            .BetragBrutto = Convert.ToSingle(If(contract.IsNettoAmount, contract.Amount + contract.TaxAmount, contract.Amount)),
            .BetragMwSt = Convert.ToSingle(contract.TaxAmount),
            .BetragNetto = Convert.ToSingle(If(contract.IsNettoAmount, contract.Amount, contract.Amount - contract.TaxAmount)),
            .Bezeichnung = contract.Name,
            .BrauchtRechnung = contract.NeedsBill,
            .Debitor = contract.Debitor.ToString,
            .Erlöskonto = contract.SalesAccount,
            .ErstelltAm = Date.Now(),
            .Fälligkeitsmonat = 1,
            .Fälligkeitstag = contract.DeadlineDay,
            .GültigAb = contract.StartDate,
            .IntervallTyp = CInt(contract.Interval),
            .KundeUID = customerId,
            .SortId = 1,
            .StatusUID = state,
            .VertragNr = contract.ContractNumber,
            .VertragUID = Guid.NewGuid,
            .Verwendungszweck1 = ViewModelBase.GetCuttedString(contract.BankUsage1?.Trim, 50),
            .Verwendungszweck2 = ViewModelBase.GetCuttedString(contract.BankUsage2?.Trim, 50)
        }

    End Function

    ''' <summary>
    ''' Applies the same field mapping as GetNewContract to a tracked entity but keeps its
    ''' VertragUID, so records linked by that UID stay attached. ErstelltAm is also reset to the
    ''' current time on every update.
    ''' </summary>
    Private Sub UpdateContract(dbContract As HumanResources.Verträge, contract As Contract, customerId As Guid, state As Guid?)

        With dbContract
            .AusgegebenAm = contract.StartDate
            .BetragBrutto = Convert.ToSingle(If(contract.IsNettoAmount, contract.Amount + contract.TaxAmount, contract.Amount))
            .BetragMwSt = Convert.ToSingle(contract.TaxAmount)
            .BetragNetto = Convert.ToSingle(If(contract.IsNettoAmount, contract.Amount, contract.Amount - contract.TaxAmount))
            .Bezeichnung = contract.Name
            .BrauchtRechnung = contract.NeedsBill
            .Debitor = contract.Debitor.ToString
            .Erlöskonto = contract.SalesAccount
            .ErstelltAm = Date.Now()
            .Fälligkeitsmonat = 1
            .Fälligkeitstag = contract.DeadlineDay
            .GültigAb = contract.StartDate
            .IntervallTyp = CInt(contract.Interval)
            .KundeUID = customerId
            .SortId = 1
            .StatusUID = state
            .VertragNr = contract.ContractNumber
            .Verwendungszweck1 = ViewModelBase.GetCuttedString(contract.BankUsage1?.Trim, 50)
            .Verwendungszweck2 = ViewModelBase.GetCuttedString(contract.BankUsage2?.Trim, 50)
        End With

    End Sub

    Private Function GetNewContractItem(articleId As Guid, newContract As HumanResources.Verträge) As HumanResources.Vertragsobjekte

        Dim newContractItem As New HumanResources.Vertragsobjekte With {
            .Anzahl = 1,
            .ArtikelUID = articleId,
            .BetragBrutto = newContract.BetragBrutto,
            .BetragMwSt = newContract.BetragMwSt,
            .BetragNetto = newContract.BetragNetto,
            .GültigAb = newContract.GültigAb
        }
        ' Calculated amounts start equal to the contract amounts. The item has quantity 1 and
        ' links to the contract through the VertragUID assigned in GetNewContract.
        newContractItem.KalkBrutto = newContractItem.BetragBrutto
        newContractItem.KalkMwSt = newContractItem.BetragMwSt
        newContractItem.KalkNetto = newContractItem.BetragNetto
        newContractItem.VertragsObjektUID = Guid.NewGuid
        newContractItem.VertragUID = newContract.VertragUID

        Return newContractItem

    End Function

    Private Function GetNewContractNote(id As Guid, note As String) As HumanResources.Notizen
        ' Backslashes are escaped first so the backslashes added before braces are not doubled.
        ' CRLF is replaced before lone CR or LF so one Windows line break becomes one \par, not
        ' two. The escaped text is wrapped in a fixed RTF header and closing group.
        Dim rtfNote As String =
"{\rtf1\deff0{\fonttbl{\f0 Calibri;}}{\colortbl ;\red0\green0\blue255 ;}{\*\defchp \fs22}{\stylesheet {\ql\fs22 Normal;}{\*\cs1\fs22 Default Paragraph Font;}{\*\cs2\sbasedon1\fs22 Line Number;}{\*\cs3\ul\fs22\cf1 Hyperlink;}{\*\ts4\tsrowd\fs22\ql\tscellpaddfl3\tscellpaddl108\tscellpaddfb3\tscellpaddfr3\tscellpaddr108\tscellpaddft3\tsvertalt\cltxlrtb Normal Table;}{\*\ts5\tsrowd\sbasedon4\fs22\ql\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trbrdrh\brdrs\brdrw10\trbrdrv\brdrs\brdrw10\tscellpaddfl3\tscellpaddl108\tscellpaddfr3\tscellpaddr108\tsvertalt\cltxlrtb Table Simple 1;}}{\*\listoverridetable}{\info{\author Import}{\creatim\yr2016\mo12\dy15\hr13\min14}{\version1}}\nouicompat\splytwnine\htmautsp\sectd\pard\plain\ql{\lang1031\langfe1031\fs22\cf0 " + note.Replace("\", "\\").Replace("{", "\{").Replace("}", "\}").Replace(vbCrLf, "\par ").Replace(vbCr, "\par ").Replace(vbLf, "\par ") + "}{\lang1031\langfe1031\fs22\cf0 .}\fs22\par}"

        ' Notiz keeps the raw text while NotizRTF holds the formatted copy. The note is linked to
        ' the contract through LinkTyp Vertrag and the contract UID.
        Return New HumanResources.Notizen With {
            .ErstellerUID = _userEmploymentUID,
            .ErstelltDatum = Date.Now.Date,
            .LinkTyp = HumanResourcesEnums.NotizenLinkTypen.Vertrag,
            .LinkUID = id,
            .Notiz = note,
            .NotizRTF = rtfNote,
            .NotizUID = Guid.NewGuid
        }

    End Function

#End Region

#Region "Import Contract Payments"

    ''' <summary>
    ''' Runs only when contract payments are enabled and _paymentsAccount is not Guid.Empty. A
    ''' payment is imported only if its ContractId is a key of contracts, the map returned by
    ''' PerformImportContracts, and no stored payment of that contract has the same booking day.
    ''' </summary>
    Private Sub PerformImportContractPayments(repository As IRechnungsManagerRepository, contracts As Dictionary(Of Integer, ContractData))

        RaiseEvent UpdateProgress("Importiere Vertragszahlungen...", 0, 0)

        If _importContractPayments = True AndAlso _paymentsAccount <> Guid.Empty Then

            RaiseEvent UpdateProgress("Lade Buchungskonten...", 0, 1)
            Dim accounts As Dictionary(Of Integer, Guid) = GetBookingAccounts()

            RaiseEvent UpdateProgress("Lade Zahlungen...", 0, 2)
            Dim payments As IEnumerable(Of ContractPayment) = repository.GetContractPayments

            RaiseEvent UpdateProgress("Lade Zahlungen...", 1, 2)
            ' Built once before the loop and not updated inside it, so the duplicate check covers
            ' payments stored before this run, not ones added during it.
            Dim existingPayments As Dictionary(Of Integer, HashSet(Of Date)) = GetExistingContractPayments()

            Dim paymentCount As Integer = payments.Count()
            Dim saveCounter As Integer = 0
            Dim step3Counter As Integer = 0

            ' An unset booking state, Guid.Empty, becomes Nothing so the payment is stored without
            ' that state.
            Dim bookingStatePaid As Guid? = If(_bookingStatePaid <> Guid.Empty, _bookingStatePaid, CType(Nothing, Guid?))
            Dim bookingStateUnpaid As Guid? = If(_bookingStateUnpaid <> Guid.Empty, _bookingStateUnpaid, CType(Nothing, Guid?))

            Dim context As HumanResources.Entities = _contextFactory.Invoke()
            Try

            For Each payment In payments

                Dim contractExists As Boolean = contracts.ContainsKey(payment.ContractId)
                Dim paymentExists As Boolean = existingPayments.ContainsKey(payment.ContractId) AndAlso existingPayments(payment.ContractId).Contains(payment.BookingDay)

                If contractExists AndAlso paymentExists = False Then

                    ' Missing sales and tax accounts are created on the fly and added to accounts.
                    ' Later payments with the same number then reuse the new UID instead of
                    ' creating another account.
                    If accounts.ContainsKey(payment.SalesAccount) = False Then
                        Dim newAccount As HumanResources.Konten = CreateNewAccount(payment.SalesAccount)
                        context.KontenSet.Add(newAccount)
                        accounts.Add(newAccount.KontoNr, newAccount.BuchungskontoUID)
                        saveCounter += 1
                    End If

                    If accounts.ContainsKey(payment.TaxAccount) = False Then
                        Dim newAccount As HumanResources.Konten = CreateNewAccount(payment.TaxAccount)
                        context.KontenSet.Add(newAccount)
                        accounts.Add(newAccount.KontoNr, newAccount.BuchungskontoUID)
                        saveCounter += 1
                    End If

                    Dim newPayment As HumanResources.Buchungen =
                        GetNewContractPayment(payment, contracts(payment.ContractId), accounts, bookingStatePaid, bookingStateUnpaid)

                    context.BuchungenSet.Add(newPayment)

                    ' Only imported payments and newly created accounts count toward the batch of
                    ' 250. Skipped payments do not.
                    saveCounter += 1
                    If saveCounter >= 250 Then
                        context.SaveChanges()
                        context.Dispose()
                        context = _contextFactory.Invoke()
                        saveCounter = 0
                    End If

                End If

                ' Progress advances for every payment, imported or skipped, so it ends at
                ' paymentCount.
                step3Counter += 1
                RaiseEvent UpdateProgress("Importiere Vertragszahlungen...", step3Counter, paymentCount)

            Next

            context.SaveChanges()
            Finally
                context.Dispose()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Selects only the two columns, groups by KontoNr and keeps the first UID per number, so
    ''' duplicate account numbers do not make ToDictionary throw.
    ''' </summary>
    Private Function GetBookingAccounts() As Dictionary(Of Integer, Guid)

        Using context As HumanResources.Entities = _contextFactory.Invoke()

            Return context.KontenSet _
                .Select(Function(x) New With {x.KontoNr, x.BuchungskontoUID}) _
                .GroupBy(Function(x) x.KontoNr, Function(KontoNr, items) New With {KontoNr, .Group = items}) _
                .ToDictionary(Function(x) x.KontoNr,
                              Function(x) x.Group.First.BuchungskontoUID)

        End Using

    End Function

#End Region

End Class
End Namespace
