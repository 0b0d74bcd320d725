' Imports records from an external invoicing repository into the Entity Framework model and builds
' contract payment bookings and income accounts. Dongles become license keys, serial numbers
' become serial-number records, and process articles are added and mapped from article id to GUID.
' Each import loads what is already stored, skips duplicates and rows whose customer id has no
' entry in the caller's map, and adds new entities to a context from _contextFactory. That context
' is saved and replaced every 250 additions, and UpdateProgress is raised once per source row.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.RechnungsManager
Imports NodaTime
Imports ViewModels.RechnungsManager

Namespace Importe.RechnungsManager
    Partial Public Class RechnungsManagerImportViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Joins bookings to their contracts and groups them by contract number, so looking up a
        ''' contract number gives the set of booking dates already stored for it.
        ''' </summary>
        Private Function GetExistingContractPayments() As Dictionary(Of Integer, HashSet(Of Date))
            Using re = _contextFactory()
                Return (From x In re.BuchungenSet
                        Join y In re.VerträgeSet On x.VertragUID Equals y.VertragUID
                        Group New With {x.Buchungsdatum, y.VertragNr} By y.VertragNr Into Group).ToDictionary(Function(x) x.VertragNr, Function(x) New HashSet(Of Date)(x.Group.Select(Function(y) y.Buchungsdatum)))
            End Using
        End Function

        ''' <summary>
        ''' Builds an unsaved, active income account with the given number and a random color drawn
        ''' from the Int32 range; Int32.MaxValue itself never occurs because the upper bound of
        ''' Random.Next is exclusive.
        ''' </summary>
        Private Function CreateNewAccount(accountId As Integer) As Konten
            Dim rnd As New Random()
            Return New Konten With {
                .Aktiv = True,
                .Bezeichnung = "Aus Rechnungen Import",
                .BuchungskontoUID = Guid.NewGuid(),
                .Farbe = rnd.Next(Int32.MinValue, Int32.MaxValue),
                .KontoNr = accountId,
                .Sichtbarkeitslevel = HumanResourcesEnums.Sichtbarkeitslevel.Jeder,
                .StandardTyp = BuchungsTypen.Einnahme
            }
        End Function

        Private Function GetNewContractPayment(contract As ContractPayment, contractData As ContractData, accounts As Dictionary(Of Integer, Guid), statePaid As Guid?, stateUnpaid As Guid?) As Buchungen
            ' Tax share of the gross amount, rounded to two decimals and clamped at zero, with
            ' zero gross giving 0 instead of a division by zero. For example, gross 119 and tax 19
            ' give 19 / 119 * 100 = 15.966…, stored as 15.97.
            Dim taxPercent = If(contract.AmountBrutto = 0, 0F, Math.Max(CSng(Math.Round(contract.AmountTax / contract.AmountBrutto * 100, 2)), 0F))
            ' The sign of PayBrutto picks the direction: a positive value goes to Zugang with
            ' Buchungstyp 0, while zero or a negative value goes to Abgang as its absolute value
            ' with type 1. Each net value deducts taxPercent of the gross, so Zugang 119 at 15.97
            ' gives 119 − 19.0043 = 100.00. The net lines rely on Abgang and Zugang being set
            ' earlier in this initializer. accounts(contract.SalesAccount) throws
            ' KeyNotFoundException when the sales account is not mapped.
            Dim payment = New Buchungen With {
                .Abgang = Math.Round(If(contract.PayBrutto > 0, 0, -contract.PayBrutto), 2),
                .BelegDatum = contract.Payday,
                .BelegNr = 1,
                .Buchungsdatum = contract.BookingDay,
                .Buchungstext = contract.Text,
                .Buchungstyp = If(contract.PayBrutto > 0, 0, 1),
                .BuchungUID = Guid.NewGuid(),
                .ErstellerUID = _userEmploymentUID,
                .ErstelltAm = Date.Today,
                .GeldKontoUID = _paymentsAccount,
                .KontoUID = accounts(contract.SalesAccount),
                .KundeUID = contractData.CustomerUID,
                .LeistungBrutto = Math.Round(contract.AmountBrutto, 2),
                .LeistungDatum = contract.BookingDay,
                .LeistungMwSt = Math.Round(contract.AmountTax, 2),
                .LeistungNetto = Math.Round(contract.AmountBrutto - contract.AmountTax, 2),
                .MwSt = Math.Round(contract.AmountTax, 2),
                .MwStProzent = taxPercent,
                .NettoAbgang = Math.Round(.Abgang - (.Abgang * (taxPercent / 100)), 2),
                .Sichtbarkeitslevel = HumanResourcesEnums.Sichtbarkeitslevel.Jeder,
                .StatusUID = If(contract.IsPaid, statePaid, stateUnpaid),
                .VertragUID = contractData.ContractUID,
                .Zugang = Math.Round(If(contract.PayBrutto > 0, contract.PayBrutto, 0), 2),
                .NettoZugang = Math.Round(.Zugang - (.Zugang * (taxPercent / 100)), 2)
            }
            payment.UpdateDigits()
            Return payment
        End Function

        Private Sub PerformImportDongles(repository As IRechnungsManagerRepository, customers As Dictionary(Of Integer, Guid))
            ' This progress message is raised even when dongle import is switched off.
            RaiseEvent UpdateProgress("Importiere Dongles...", 0, 0)

            If _importDongles Then
                RaiseEvent UpdateProgress("Lade Dongles...", 0, 2)
                Dim dongles = repository.GetDongles()

                RaiseEvent UpdateProgress("Lade Dongles...", 1, 2)
                Dim existingDongles = GetExistingDongles()

                ' The total counts every source row, including skipped ones, so progress reaches
                ' max once the loop ends.
                Dim max = dongles.Count

                Dim imported = 0
                Dim current = 0

                Dim context = _contextFactory()
                For Each dongle In dongles
                    ' A dongle is skipped when any existing entry compares equal with =; the
                    ' search is linear for each dongle.
                    If existingDongles.FirstOrDefault(Function(x) x = dongle) Is Nothing Then
                        Dim customerUID As Guid
                        ' A dongle whose customer id is missing from the map is silently skipped,
                        ' but it still counts toward progress.
                        If customers.TryGetValue(dongle.CustomerId, customerUID) Then
                            Dim newLicense = CreateNewLicenseEntry(customerUID, dongle)
                            context.LizenzschlüsselSet.Add(newLicense)
                            current += 1
                            ' Every 250 added licenses the batch is saved and the context is
                            ' replaced, which keeps the set of tracked entities small. current
                            ' counts only additions, not rows read.
                            If current >= 250 Then
                                context.SaveChanges()
                                context.Dispose()
                                context = _contextFactory()
                                current = 0
                            End If
                        End If
                    End If

                    imported += 1

                    RaiseEvent UpdateProgress("Importiere Dongles...", imported, max)
                Next

                ' Saves the final partial batch; with nothing pending, this save has no work to
                ' do.
                context.SaveChanges()
                context.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Pairs each stored license ID with its customer's number. This matches the shape of
        ''' incoming dongles, because CreateNewLicenseEntry stores the serial number as the license
        ''' ID.
        ''' </summary>
        Private Function GetExistingDongles() As List(Of DongleEntry)
            Using re = _contextFactory()
                Return (From x In re.LizenzschlüsselSet
                        Join y In re.KundenSet On x.KundeUID Equals y.KundeUID
                        Select New DongleEntry() With {
                                    .CustomerID = y.Kundennummer,
                                    .Serialnumber = x.ID
                        }).ToList()
            End Using
        End Function

        ''' <summary>
        ''' The dongle's serial number serves as both the name and the ID of the license, and
        ''' DongleDay to ReturnDay becomes its validity range.
        ''' </summary>
        Private Function CreateNewLicenseEntry(customerUID As Guid, dongle As Models.RechnungsManager.DongleEntry) As Lizenzschlüssel
            Return New Lizenzschlüssel() With {
                .Bezeichnung = dongle.Serialnumber,
                .Bis = dongle.ReturnDay,
                .ErstellerUID = _userEmploymentUID,
                .ID = dongle.Serialnumber,
                .KundeUID = customerUID,
                .LizenzschlüsselUID = Guid.NewGuid(),
                .Notiz = dongle.Note,
                .Von = dongle.DongleDay
            }
        End Function

        Private Sub PerformImportSerialNumbers(repository As IRechnungsManagerRepository, customers As Dictionary(Of Integer, Guid))
            ' Unlike the dongle import, no progress message is raised when this import is switched
            ' off.
            If _importSerialNumbers Then
                RaiseEvent UpdateProgress("Importiere Seriennummern...", 0, 0)
                Dim existingSerialNumbers = GetExistingSerialNumbers()
                Dim serialNumbers = repository.GetSerialnumbers()

                Dim max = serialNumbers.Count

                Dim imported = 0
                Dim current = 0

                Dim context = _contextFactory()

                For Each serialNumber In serialNumbers
                    ' A serial number counts as a duplicate only on an exact string match against
                    ' numbers stored before the loop began. An unmapped customer id skips the row.
                    If Not existingSerialNumbers.Contains(serialNumber.Number) AndAlso customers.ContainsKey(serialNumber.CustomerId) Then
                        Dim newSerialNumber = GetNewSerialNumber(serialNumber, customers)
                        context.SeriennummernSet.Add(newSerialNumber)
                        current += 1
                        ' Uses the same 250-entity save-and-replace batching as the dongle import.
                        If current >= 250 Then
                            context.SaveChanges()
                            context.Dispose()
                            context = _contextFactory()
                            current = 0
                        End If
                    End If

                    imported += 1

                    RaiseEvent UpdateProgress("Importiere Seriennummern...", imported, max)
                Next

                context.SaveChanges()
            End If
        End Sub

        ''' <summary>
        ''' Loads every stored serial number into a HashSet so that each duplicate check during the
        ''' import is a constant-time lookup; the default comparer is case-sensitive.
        ''' </summary>
        Private Function GetExistingSerialNumbers() As HashSet(Of String)
            Using re = _contextFactory()
                re.SetAsReadOnly()

                Dim serialNumbers = (From x In re.SeriennummernSet
                                     Select x.Seriennummer).ToList()

                Return New HashSet(Of String)(serialNumbers)
            End Using
        End Function

        Private Function GetNewSerialNumber(number As SerialNumber, customers As Dictionary(Of Integer, Guid)) As Seriennummern
            ' A missing record, or a number that is empty or whitespace, yields Nothing.
            If String.IsNullOrWhiteSpace(number?.Number) Then
                Return Nothing
            End If

            ' A null map or an unmapped customer also yields Nothing, so the customer lookup below
            ' cannot throw.
            If customers Is Nothing OrElse Not customers.ContainsKey(number.CustomerId) Then
                Return Nothing
            End If

            Return New Seriennummern With {
                            .KundeUID = customers(number.CustomerId),
                            .Netz = number.Net,
                            .Notiz = number.Note,
                            .Prüfen = number.Check,
                            .Seriennummer = number.Number,
                            .SeriennummerUID = Guid.NewGuid(),
                            .Typ = number.Type,
                            .Version = number.Version,
                            .Zeit = number.Time
            }
        End Function

        Private Function PerformImportProcessArticles(repository As IRechnungsManagerRepository) As Dictionary(Of Integer, Guid)
            RaiseEvent UpdateProgress("Importiere Vorgangsartikel...", 0, 0)

            ' The existing map is loaded whether or not the import is enabled, so callers always
            ' receive article-id-to-GUID mappings for stored articles.
            Dim existingProccessArticles = GetExistingProcessArticles()
            Dim existingIds = New HashSet(Of Guid)(existingProccessArticles.Select(Function(x) x.Value))

            If _importProcessArticles Then
                Dim processArticles = repository.GetProcessArticles()
                Dim max = processArticles.Count
                Dim imported = 0
                Dim current = 0

                Dim context = _contextFactory()

                For Each processArticle In processArticles
                    Dim newProcessArticle = GetNewProcessArticle(processArticle, existingIds)
                    If newProcessArticle IsNot Nothing Then
                        ' An article is added only when its source id is not yet in the map.
                        ' Recording each added article in the map also stops a repeated id later
                        ' in the same source list from being inserted twice.
                        If Not existingProccessArticles.ContainsKey(processArticle.ArticleId) Then
                            context.VorgangsartikelSet.Add(newProcessArticle)
                            existingProccessArticles.Add(newProcessArticle.ArtikelId, newProcessArticle.ArtikelUID)
                            current += 1
                            If current >= 250 Then
                                context.SaveChanges()
                                context.Dispose()
                                context = _contextFactory()
                                current = 0
                            End If
                        End If
                    End If

                    imported += 1

                    RaiseEvent UpdateProgress("Importiere Vorgangsartikel...", imported, max)
                Next
                context.SaveChanges()
            End If

            ' Returns stored articles together with the ones added here, keyed by article id.
            Return existingProccessArticles
        End Function

        ''' <summary>
        ''' Grouping by ArtikelId keeps one entry per id even when the table holds duplicates; the
        ''' UID comes from the first row of each group, and this query sets no order among those
        ''' rows.
        ''' </summary>
        Private Function GetExistingProcessArticles() As Dictionary(Of Integer, Guid)
            Using re = _contextFactory()
                Return (From x In re.VorgangsartikelSet
                        Select x.ArtikelId, x.ArtikelUID
                        Group By ArtikelId Into Group).ToDictionary(
                        Function(x) x.ArtikelId,
                        Function(x) x.Group.First().ArtikelUID)
            End Using
        End Function

    End Class
End Namespace
