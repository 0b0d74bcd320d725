Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.RechnungsManager
Imports ViewModels.RechnungsManager

Namespace Importe.RechnungsManager
    ''' <summary>
    ''' The rest of the import: the lookup holders the other pieces fill, the processes with their
    ''' positions and payments, and the warning types and warnings.
    ''' </summary>
    Partial Public Class RechnungsManagerImportViewModel
        Inherits ViewModelBase

        Private Class ContractData
            Public ContractUID As Guid
            Public CustomerUID As Guid
        End Class

        Private Class CustomerMetadata
            Public Customers As Dictionary(Of Integer, Guid)
            Public Origins As Dictionary(Of String, Guid)
            Public States As HashSet(Of Guid)
        End Class

        Private Class NewPartnerResult
            Public Partner As Ansprechpartner
            Public Contacts As List(Of AnsprechpartnerKontakte)
        End Class

        Private Class Metadata
            Public BookingAccounts As IEnumerable(Of NameValuePair(Of Guid))
            Public BookingStates As IEnumerable(Of State)
            Public MoneyAccounts As IEnumerable(Of NameValuePair(Of Guid))
        End Class

        ''' <summary>
        ''' Loads the booking accounts, booking states and money accounts the import offers.
        ''' </summary>
        Public Async Function LoadDataAsync() As Task
            ' IsBusy is set inside the Try, so the Finally clears it after both success and
            ' failure. The three properties are assigned only after GetMetadata returns, so a
            ' failing loader leaves Accounts, BookingStates and MoneyAccounts at their earlier
            ' values.
            Try
                IsBusy = True
                Dim meta = Await GetMetadata()
                Accounts = meta.BookingAccounts
                BookingStates = meta.BookingStates
                MoneyAccounts = meta.MoneyAccounts
            Catch ex As Exception
                ' If no exception handler is set, the null-conditional call does nothing: the
                ' error is dropped and the task completes normally.
                _exceptionHandler?.HandleException("Fehler beim Laden der Daten", ex, "LoadDataAsync")
            Finally
                IsBusy = False
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing for an article without a name; the new UID is one no stored article has.
        ''' </summary>
        Private Function GetNewProcessArticle(article As ProcessArticle, existingIds As HashSet(Of Guid)) As Vorgangsartikel
            If String.IsNullOrWhiteSpace(article.Name) Then Return Nothing
            Dim uid As Guid
            ' HashSet.Add returns False for a UID already present, which makes the loop draw
            ' again. On success the new UID is also recorded in existingIds, so later calls that
            ' pass the same set avoid it too.
            Do
                uid = Guid.NewGuid()
            Loop While Not existingIds.Add(uid)
            ' Names are trimmed and passed through GetCuttedString with a limit of 255, and the
            ' short name with 10. LongName goes in as it is.
            Return New Vorgangsartikel With {
                .ArtikelUID = uid,
                .ArtikelId = article.ArticleId,
                .Bezeichnung1 = GetCuttedString(article.Name?.Trim(), 255),
                .Bezeichnung2 = GetCuttedString(article.SearchName?.Trim(), 255),
                .BezeichnungLang = article.LongName,
                .Kürzel = GetCuttedString(article.ShortName?.Trim(), 10),
                .PreisBrutto = article.Brutto,
                .PreisNetto = article.Netto,
                .PreisMwSt = article.Tax,
                .MwStKontoNormal = article.SalesAccount,
                .PersonaleinsatzKosten = article.EmployeeCosts,
                .PersonaleinsatzStunden = article.EmployeeHours,
                .Wareneinsatz = article.RessourceUsage
            }
        End Function

        ''' <summary>
        ''' Old process id and type to the VorgangUID of the stored processes.
        ''' </summary>
        Private Function GetExistingProcesses() As Dictionary(Of Tuple(Of Integer, Integer), Guid)
            ' Only three columns are read. Grouping happens in memory after ToList, so duplicate
            ' (Typ, VorgangsNr) pairs in the store do not make ToDictionary throw; the first row
            ' of each group wins.
            Using re = _contextFactory()
                Return (From x In re.VorgängeSet Select x.Typ, x.VorgangsNr, x.VorgangUID).ToList() _
                    .GroupBy(Function(x) Tuple.Create(x.Typ, x.VorgangsNr)) _
                    .ToDictionary(Function(x) x.Key, Function(x) x.First().VorgangUID)
            End Using
        End Function

        ''' <summary>
        ''' Adds each source process that is not yet stored and whose customer id is a key of
        ''' customers, together with its positions. Saves in batches through fresh contexts. The
        ''' articles map turns source article ids into ArtikelUIDs.
        ''' </summary>
        Private Sub PerformImportProcesses(repository As IRechnungsManagerRepository, customers As Dictionary(Of Integer, Guid), articles As Dictionary(Of Integer, Guid))
            ' The 0-of-0 progress is raised before the switch is checked, so it appears even when
            ' this step is off.
            RaiseEvent UpdateProgress("Importiere Vorgänge...", 0, 0)
            If Not _importProcesses Then Return

            ' Loaded once. Each newly added process is put into it below, so a repeated (type, id)
            ' later in the same source list is skipped too.
            Dim existing = GetExistingProcesses()
            Dim processes = repository.GetProcesses()
            Dim max = processes.Count
            Dim imported = 0
            Dim current = 0
            ' One context collects entities until about 250 have been counted, then it is saved
            ' and replaced.
            Dim context = _contextFactory()

            For Each process In processes
                ' The type is converted to Integer to match the key shape that
                ' GetExistingProcesses builds from Typ.
                Dim key = Tuple.Create(CInt(process.Type), process.ProcessId)
                ' Processes of unknown customers and those already stored are skipped.
                If Not existing.ContainsKey(key) AndAlso customers.ContainsKey(process.CustomerId) Then
                    Dim newProcess As New Vorgänge With {
                        .VorgangUID = Guid.NewGuid(),
                        .VorgangsNr = process.ProcessId,
                        .Typ = process.Type,
                        .Datum = process.Day,
                        .FussText = process.FootText,
                        .BezahltAm = process.PaidAt,
                        .Zahlbetrag = process.PayAmount,
                        .Titel = GetCuttedString(process.Subject?.Trim(), 255),
                        .Zieltage = process.TargetDays,
                        .KundeUID = customers(process.CustomerId)
                    }
                    context.VorgängeSet.Add(newProcess)
                    existing.Add(key, newProcess.VorgangUID)

                    ' A process whose Positions is Nothing is handled as one with no positions.
                    For Each position In If(process.Positions, New List(Of ProcessPosition))
                        Dim articleUID As Guid
                        ' An article id missing from articles leaves ArtikelUID as Nothing instead
                        ' of failing. InSummierung is stored as 1 or 0.
                        context.VorgangspositionenSet.Add(New Vorgangspositionen With {
                            .VorgangspositionUID = Guid.NewGuid(),
                            .VorgangUID = newProcess.VorgangUID,
                            .ArtikelUID = If(articles.TryGetValue(position.ArticleId, articleUID), articleUID, CType(Nothing, Guid?)),
                            .Position = position.Position,
                            .Text = position.Text,
                            .Anzahl = position.ArticleAmount,
                            .Preis = position.ArticlePrice,
                            .Rabattsatz = position.DiscountPercent,
                            .Rabattbetrag = position.DiscountAmount,
                            .Gesamt = position.TotalAmount,
                            .MwStSatz = position.TaxSet,
                            .MwStBetrag = position.TaxAmount,
                            .InSummierung = If(position.IsInSummary, 1, 0)
                        })
                        ' Positions count toward the batch along with their process, so a process
                        ' with 9 positions adds 10.
                        current += 1
                    Next

                    current += 1
                    ' Example: with 3 positions per process, current grows by 4 each time and
                    ' reaches 252 after the 63rd process, which triggers the save. A batch can
                    ' pass 250 by at most the size of its last process.
                    If current >= 250 Then
                        context.SaveChanges()
                        ' After saving, the context is disposed and a new one is created, so
                        ' entities already saved are no longer tracked.
                        context.Dispose()
                        context = _contextFactory()
                        current = 0
                    End If
                End If

                ' imported counts every source process, skipped ones included, so the progress
                ' reaches max at the end.
                imported += 1
                RaiseEvent UpdateProgress("Importiere Vorgänge...", imported, max)
            Next

            ' Saves the last, partial batch. It runs even when nothing was added.
            context.SaveChanges()
            context.Dispose()
        End Sub

        ''' <summary>
        ''' Books each payment of an invoice into the processes' money account; an empty account turns
        ''' the step off. A payment whose receipt number is already booked there is skipped.
        ''' </summary>
        Private Sub PerformImportProcessPayments(repository As IRechnungsManagerRepository)
            RaiseEvent UpdateProgress("Importiere Vorgangszahlungen...", 0, 0)
            If Not _importProcessPayments OrElse _processesAccount = Guid.Empty Then Return

            ' Payments are matched only to processes of type Rechnung with the payment's
            ' ProcessId; any other process type never gets a booking.
            Dim processes = GetExistingProcesses()
            Dim customers As Dictionary(Of Guid, Guid)
            Dim booked As HashSet(Of Integer)
            Using re = _contextFactory()
                ' Maps each stored process UID to its customer, for KundeUID. It is read fully
                ' into memory in a short-lived context before the insert context opens.
                customers = re.VorgängeSet.Select(Function(x) New With {x.VorgangUID, x.KundeUID}).ToDictionary(Function(x) x.VorgangUID, Function(x) x.KundeUID)
                ' BelegNr values already booked on this money account. Adding each new BonId below
                ' also stops a duplicate within the same source list.
                booked = New HashSet(Of Integer)(re.BuchungenSet.Where(Function(x) x.GeldKontoUID = _processesAccount).Select(Function(x) x.BelegNr).ToList())
            End Using

            Dim payments = repository.GetProcessPayments()
            Dim max = payments.Count
            Dim imported = 0
            Dim context = _contextFactory()
            For Each payment In payments
                Dim processUID As Guid
                If Not booked.Contains(payment.BonId) AndAlso processes.TryGetValue(Tuple.Create(CInt(HumanResourcesEnums.Vorgangstypen.Rechnung), payment.ProcessId), processUID) Then
                    ' An amount of zero or more gives type 0 with Zugang equal to the amount. A
                    ' negative amount gives type 1 with Abgang equal to its negation; for example,
                    ' -30 gives Zugang 0 and Abgang 30. Receipt, booking and service date all take
                    ' the payment day.
                    Dim booking As New Buchungen With {
                        .BuchungUID = Guid.NewGuid(),
                        .GeldKontoUID = _processesAccount,
                        .KundeUID = customers(processUID),
                        .BelegNr = payment.BonId,
                        .BelegDatum = payment.Day,
                        .Buchungsdatum = payment.Day,
                        .LeistungDatum = payment.Day,
                        .Buchungstext = $"Zahlung Rechnung {payment.ProcessId}",
                        .Notiz = payment.Note,
                        .Buchungstyp = If(payment.Amount >= 0, 0, 1),
                        .Zugang = Math.Max(payment.Amount, 0),
                        .Abgang = Math.Max(-payment.Amount, 0),
                        .ErstellerUID = _userEmploymentUID,
                        .ErstelltAm = Date.Today
                    }
                    booking.UpdateDigits()
                    context.BuchungenSet.Add(booking)
                    booked.Add(payment.BonId)
                End If
                imported += 1
                RaiseEvent UpdateProgress("Importiere Vorgangszahlungen...", imported, max)
            Next
            ' All payment bookings are saved in one SaveChanges, unlike the batched process
            ' import.
            context.SaveChanges()
            context.Dispose()
        End Sub

        ''' <summary>
        ''' Returns the old warning type id to MahnartUID for the stored types and those added now.
        ''' </summary>
        Private Function PerformImportWarningTypes(repository As IRechnungsManagerRepository) As Dictionary(Of Integer, Guid)
            RaiseEvent UpdateProgress("Importiere Mahnarten...", 0, 0)
            Using context = _contextFactory()
                ' Stored types are grouped by Id, so a duplicate Id keeps its first UID. The map
                ' is returned even when importing is off, so warnings can still be matched to
                ' stored types.
                Dim types = (From x In context.MahnartenSet Select x.Id, x.MahnartUID).ToList() _
                    .GroupBy(Function(x) x.Id).ToDictionary(Function(x) x.Key, Function(x) x.First().MahnartUID)
                If _importWarningTypes Then
                    For Each type In repository.GetWarningTypes()
                        ' A type whose Id is already stored, or was added earlier in this loop, is
                        ' skipped.
                        If Not types.ContainsKey(type.Id) Then
                            Dim newType As New Mahnarten With {.MahnartUID = Guid.NewGuid(), .Id = type.Id, .Titel = type.Title, .Text = type.Text, .Text2 = type.Text2, .FussText = type.FootText}
                            context.MahnartenSet.Add(newType)
                            types.Add(type.Id, newType.MahnartUID)
                        End If
                    Next
                    context.SaveChanges()
                End If
                Return types
            End Using
        End Function

        ''' <summary>
        ''' Adds the warnings of stored processes whose type is known; a process's warning of the same
        ''' type and day is not added twice.
        ''' </summary>
        Private Sub PerformImportWarnings(repository As IRechnungsManagerRepository, warningTypes As Dictionary(Of Integer, Guid))
            RaiseEvent UpdateProgress("Importiere Mahnungen...", 0, 0)
            If Not _importWarnings Then Return

            ' Re-read from the store, so it includes processes saved before this call.
            Dim processes = GetExistingProcesses()
            Using context = _contextFactory()
                ' Keys (process, type, day) of the stored warnings. VorgangUID is nullable here,
                ' so the key uses Guid?.
                Dim stored = New HashSet(Of Tuple(Of Guid?, Guid, Date))(
                    context.MahnungenSet.Select(Function(x) New With {x.VorgangUID, x.ArtUID, x.Datum}).ToList().Select(Function(x) Tuple.Create(x.VorgangUID, x.ArtUID, x.Datum)))
                Dim warnings = repository.GetWarnings()
                Dim max = warnings.Count
                Dim imported = 0
                For Each warning In warnings
                    Dim processUID As Guid, typeUID As Guid
                    ' The checks short-circuit in order, so stored.Add runs only when both process
                    ' and type are known. Add returns False for a key already present; two source
                    ' warnings with the same process, type and day therefore add one row.
                    If processes.TryGetValue(Tuple.Create(CInt(warning.ProcessType), warning.ProcessId), processUID) AndAlso
                       warningTypes.TryGetValue(warning.WarningTypeId, typeUID) AndAlso
                       stored.Add(Tuple.Create(CType(processUID, Guid?), typeUID, warning.Day)) Then
                        context.MahnungenSet.Add(New Mahnungen With {.MahnungUID = Guid.NewGuid(), .VorgangUID = processUID, .ArtUID = typeUID,
                                                 .Datum = warning.Day, .Mahngebühr = warning.WarningPrice, .OffenerBetrag = warning.OpenAmount})
                    End If
                    imported += 1
                    RaiseEvent UpdateProgress("Importiere Mahnungen...", imported, max)
                Next
                ' All warnings are saved with a single SaveChanges.
                context.SaveChanges()
            End Using
        End Sub

    End Class
End Namespace
