' Imports customers from an IRechnungsManagerRepository into the Entity Framework context. Each
' new customer gets a Kunden row and a default visibility row, plus an origin, a contact person
' with contact entries, and a company record when the source has them. PerformImportCustomers
' first loads existing customer numbers, origins and customer status UIDs through
' GetCustomerMetadata. It then makes sure the two fixed status rows exist before any customer
' points at them. The metadata dictionaries grow as rows are added, so repeated source customers
' are skipped and origins are shared. Rows are saved in batches, each on a fresh context.
Option Strict Off
Imports System.Data.Entity
Imports System.Text.RegularExpressions
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.RechnungsManager
Imports ViewModels.RechnungsManager

Namespace Importe.RechnungsManager
    Partial Public Class RechnungsManagerImportViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Returns the customer number to UID map, holding pre-existing customers plus those added
        ''' here. When _importCustomers is False, nothing is written and only the existing map is
        ''' returned.
        ''' </summary>
        Private Function PerformImportCustomers(repository As IRechnungsManagerRepository) As Dictionary(Of Integer, Guid)
            RaiseEvent UpdateProgress("Importiere Kunden...", 0, 0)
            Dim meta = GetCustomerMetadata()
            If _importCustomers Then
                Dim customers = repository.GetCustomers()
                Dim allCount = customers.Count()
                Dim counter = 0
                Dim importCounter = 0
                Dim context = _contextFactory()
                Try
                ' The status rows join the first context, so they are saved with the first batch
                ' or the final save, before or together with customers that reference them.
                CreateMissingStates(context, meta.States)
                For Each customer In customers
                    If Not meta.Customers.ContainsKey(customer.Id) Then
                        Dim newCustomer = GetNewCustomer(customer)
                        context.KundenSet.Add(newCustomer)
                        meta.Customers.Add(newCustomer.Kundennummer, newCustomer.KundeUID)
                        context.KundensichtbarkeitenSet.Add(GetNewDefaultVisibility(newCustomer.KundeUID))
                        counter += 1
                        ' The origin is cut before the lookup so the dictionary key matches the
                        ' Bezeichnung stored by GetNewCustomerOrigin.
                        customer.Origin = GetCuttedString(customer.Origin, 50)
                        If Not String.IsNullOrWhiteSpace(customer.Origin) Then
                            If Not meta.Origins.ContainsKey(customer.Origin) Then
                                Dim origin = GetNewCustomerOrigin(customer.Origin)
                                context.KundenherkünfteSet.Add(origin)
                                meta.Origins.Add(origin.Bezeichnung, origin.KundenherkunftUID)
                            End If
                            newCustomer.KundenherkunftUID = meta.Origins(customer.Origin)
                            ' Incremented even when an existing origin is reused and nothing new
                            ' was added.
                            counter += 1
                        End If

                        If Not String.IsNullOrWhiteSpace(customer.PartnerName) Then
                            Dim newPartner = GetNewCustomerPartner(newCustomer.KundeUID, customer)
                            context.AnsprechpartnerSet.Add(newPartner.Partner)
                            context.AnsprechpartnerKontakteSet.AddRange(newPartner.Contacts)
                            ' Counts the partner plus each contact entry, from one to six
                            ' entities.
                            counter += newPartner.Contacts.Count + 1
                        End If

                        If Not String.IsNullOrWhiteSpace(customer.CompanyName) Then
                            Dim firma = GetNewCustomerCompany(newCustomer.KundeUID, customer)
                            context.KundenfirmenSet.Add(firma)
                            counter += 1
                        End If

                        counter += 1
                        ' Example: a customer with origin, a partner with two contacts and a
                        ' company adds 2 + 1 + 3 + 1 = 7. After 36 such customers the counter
                        ' reaches 252, which triggers a save and a reset.
                        If counter >= 250 Then
                            context.SaveChanges()
                            context.Dispose()
                            ' A new context starts with an empty change tracker. Rows from earlier
                            ' batches are already saved, and later rows refer to them only by UID.
                            context = _contextFactory()
                            counter = 0
                        End If
                    End If
                    ' Counts every source customer, skipped or not, so progress reaches allCount.
                    importCounter += 1
                    RaiseEvent UpdateProgress("Importiere Kunden...", importCounter, allCount)
                Next
                ' Saves the last partial batch. On an exception, Finally disposes the current
                ' context and its unsaved batch is dropped, while earlier batches stay saved.
                context.SaveChanges()
                Finally
                    context.Dispose()
                End Try
            End If

            Return meta.Customers
        End Function

        ''' <summary>
        ''' Uses a read-only context that is disposed before returning, so the dictionaries outlive
        ''' it and are then updated by PerformImportCustomers.
        ''' </summary>
        Private Function GetCustomerMetadata() As CustomerMetadata
            Dim result As CustomerMetadata
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' Opening the connection explicitly keeps one connection open for all three
                ' queries instead of letting Entity Framework open and close it per query.
                context.Database.Connection.Open()
                ' Grouping by Kundennummer keeps ToDictionary from throwing when the database
                ' holds duplicate numbers. The first UID in each group is kept. Origins are
                ' handled the same way by Bezeichnung.
                Dim customerIds = (From x In context.KundenSet
                                   Select x.Kundennummer, x.KundeUID
                                   Group By Kundennummer Into Group) _
                                   .ToDictionary(Function(x) x.Kundennummer, Function(y) y.Group.First().KundeUID)
                Dim origins = (From x In context.KundenherkünfteSet
                               Select x.Bezeichnung, x.KundenherkunftUID
                               Group By Bezeichnung Into Group) _
                               .ToDictionary(Function(x) x.Bezeichnung, Function(y) y.Group.First().KundenherkunftUID)
                ' Only customer status values are loaded. CreateMissingStates checks the two
                ' fixed UIDs against this set.
                Dim states = context.StatuswerteSet.Where(Function(x) x.Typ = StatuswerteTypen.Kunde) _
                                                    .Select(Function(x) x.StatusUID) _
                                                    .ToList()
                result = New CustomerMetadata() With {
                    .Customers = customerIds,
                    .Origins = origins,
                    .States = New HashSet(Of Guid)(states)
                }
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Adds only the fixed status rows that are absent, so GetNewCustomer can always assign
        ''' UID_STATE_CURRENT or UID_STATE_OLD.
        ''' </summary>
        Private Sub CreateMissingStates(context As Entities, states As HashSet(Of Guid))
            If Not states.Contains(UID_STATE_CURRENT) Then
                ' Each call creates its own Random. Next(Integer.MinValue, Integer.MaxValue) can
                ' return any Integer except MaxValue.
                context.StatuswerteSet.Add(New Statuswerte() With {
                                           .Bezeichnung = "Aktuell",
                                           .Farbe = New Random().Next(Integer.MinValue, Integer.MaxValue),
                                           .InternerWert = KundenStatusInternals.Aktuell,
                                           .SortId = 1,
                                           .Typ = StatuswerteTypen.Kunde,
                                           .StatusUID = UID_STATE_CURRENT})
            End If

            If Not states.Contains(UID_STATE_OLD) Then
                context.StatuswerteSet.Add(New Statuswerte() With {
                                           .Bezeichnung = "Nicht aktuell",
                                           .Farbe = New Random().Next(Integer.MinValue, Integer.MaxValue),
                                           .InternerWert = KundenStatusInternals.NichtAktuell,
                                           .SortId = 2,
                                           .Typ = StatuswerteTypen.Kunde,
                                           .StatusUID = UID_STATE_OLD})
            End If
        End Sub

        ''' <summary>
        ''' Text fields are trimmed with null-conditional calls and cut with GetCuttedString to
        ''' per-field lengths. Debitor, Note, Discount and TaxId are copied unchanged.
        ''' </summary>
        Private Function GetNewCustomer(customer As Customer) As Kunden
            Dim newCustomer = New Kunden()
            newCustomer.Bezeichnung = GetCuttedString(customer.SearchName?.Trim(), 200)
            newCustomer.Debitor = customer.Debitor
            newCustomer.Email = GetCuttedString(customer.Email?.Trim(), 50)
            newCustomer.ErfasstAm = DateTime.Now
            newCustomer.Fax = GetCuttedString(customer.Fax?.Trim(), 30)
            newCustomer.Firma = GetCuttedString(customer.CompanyName?.Trim(), 200)
            newCustomer.Kundennummer = customer.Id
            newCustomer.KundeUID = Guid.NewGuid()
            newCustomer.Kürzel = GetCuttedString(customer.ShortName?.Trim(), 10)
            newCustomer.Notiz = customer.Note
            newCustomer.Ort = GetCuttedString(customer.City?.Trim(), 50)
            newCustomer.PLZ = GetCuttedString(customer.PostCode?.Trim(), 5)
            newCustomer.Rabatt = customer.Discount
            ' Depends on CreateMissingStates having added these UIDs to the same context or an
            ' earlier saved one.
            newCustomer.StatusUID = If(customer.IsCurrent, UID_STATE_CURRENT, UID_STATE_OLD)
            newCustomer.Strasse = GetCuttedString(customer.Street?.Trim, 50)
            newCustomer.Telefon1 = GetCuttedString(customer.Telefone1?.Trim(), 30)
            ' Example: Id 1001 gives Typ 1, while Id 1000 or below gives Typ 2.
            newCustomer.Typ = If(customer.Id > 1000, 1, 2)
            newCustomer.UmsatzsteuerId = customer.TaxId
            ' Suchname and Bezeichnung both come from SearchName with the same 200 limit.
            newCustomer.Suchname = GetCuttedString(customer.SearchName?.Trim(), 200)
            newCustomer.Zusatz1 = GetCuttedString(customer.Addition1?.Trim(), 50)
            newCustomer.Zusatz2 = GetCuttedString(customer.Addition2?.Trim(), 50)
            Return newCustomer
        End Function

        ''' <summary>
        ''' Creates one visibility row per customer, with Guid.Empty for both AbteilungUID and
        ''' BetriebUID.
        ''' </summary>
        Private Function GetNewDefaultVisibility(customerId As Guid) As Kundensichtbarkeiten
            Return New Kundensichtbarkeiten() With {
                .AbteilungUID = Guid.Empty,
                .BetriebUID = Guid.Empty,
                .KundeUID = customerId,
                .SichtbarkeitUID = Guid.NewGuid()
            }
        End Function

        ''' <summary>
        ''' Receives an origin already cut to 50 by the caller, so the second cut leaves it
        ''' unchanged. The note records the current short date of the import.
        ''' </summary>
        Private Function GetNewCustomerOrigin(origin As String) As Kundenherkünfte
            Return New Kundenherkünfte() With {
                .Bezeichnung = GetCuttedString(origin, 50),
                .Farbe = New Random().Next(Integer.MinValue, Integer.MaxValue),
                .KundenherkunftUID = Guid.NewGuid(),
                .Notiz = $"Aus Rechnungs-Manager Import vom {DateTime.Now.ToShortDateString()}"
            }
        End Function

        ''' <summary>
        ''' CompanyName is trimmed without a null check. The only caller invokes this after testing
        ''' CompanyName for null or whitespace. Address and tax fields here allow longer lengths
        ''' than on Kunden, and the legal form is derived from the untrimmed name.
        ''' </summary>
        Private Function GetNewCustomerCompany(customerId As Guid, customer As Customer) As Kundenfirmen
            Return New Kundenfirmen() With {
                .Bezeichnung = GetCuttedString(customer.CompanyName.Trim(), 255),
                .DebitorNummer = customer.Debitor,
                .Firma = GetCuttedString(customer.CompanyName.Trim(), 255),
                .FirmaUID = Guid.NewGuid(),
                .GültigAb = New DateTime(2000, 1, 1),
                .KundeUID = customerId,
                .Ort = GetCuttedString(customer.City?.Trim, 100),
                .PLZ = GetCuttedString(customer.PostCode?.Trim, 5),
                .SortId = 1,
                .Strasse = GetCuttedString(customer.Street?.Trim, 100),
                .UmsatzsteuerIdentnummer = GetCuttedString(customer.TaxId?.Trim, 50),
                .Unternehmensform = GetCompanyType(customer.CompanyName)
            }
        End Function

        ''' <summary>
        ''' The checks run in order and the first match wins. For example, "Müller GmbH &amp; Co.
        ''' KG" returns GmbH because "gmbh" is tested before "kg".
        ''' </summary>
        Private Function GetCompanyType(companyName As String) As Unternehmensformen
            Dim lowerName = companyName.ToLower()
            If lowerName.Contains("gmbh") Then
                Return Unternehmensformen.GmbH
            ElseIf Regex.IsMatch(lowerName, "\bag\b") Then
                Return Unternehmensformen.AGAktG
            ElseIf lowerName.Contains("gbr") Then
                Return Unternehmensformen.GbR
            ElseIf lowerName.Contains("kg") Then
                Return Unternehmensformen.KG
            ElseIf lowerName.Contains("ohg") Then
                Return Unternehmensformen.OhG
            ElseIf lowerName.Contains("e.v") Then
                Return Unternehmensformen.EV
            Else
                Return Unternehmensformen.Andere
            End If
        End Function

        ''' <summary>
        ''' Builds one partner and up to five contact entries. The caller adds the partner and the
        ''' list and counts both.
        ''' </summary>
        Private Function GetNewCustomerPartner(customerId As Guid, customer As Customer) As NewPartnerResult
            Dim partner = New Ansprechpartner() With {
                .AnsprechpartnerUID = Guid.NewGuid(),
                .GültigAb = New DateTime(2000, 1, 1),
                .KundeUID = customerId,
                .Rufname = customer.PartnerName
            }

            Dim contacts As New List(Of AnsprechpartnerKontakte)
            ' Contact values are stored exactly as in the source, without the trimming and cutting
            ' applied to the customer row. Each entry copies the partner's validity dates and uses
            ' SortId 1.
            If Not String.IsNullOrWhiteSpace(customer.Telefone1) Then
                contacts.Add(New AnsprechpartnerKontakte() With {
                                .AnsprechpartnerUID = partner.AnsprechpartnerUID,
                                .GültigAb = partner.GültigAb,
                                .GültigBis = partner.GültigBis,
                                .Kontakt = customer.Telefone1,
                                .KontakUID = Guid.NewGuid(),
                                .SortId = 1,
                                .Typ = 3
                            })
            End If

            If Not String.IsNullOrWhiteSpace(customer.Telefone2) Then
                contacts.Add(New AnsprechpartnerKontakte() With {
                                .AnsprechpartnerUID = partner.AnsprechpartnerUID,
                                .GültigAb = partner.GültigAb,
                                .GültigBis = partner.GültigBis,
                                .Kontakt = customer.Telefone2,
                                .KontakUID = Guid.NewGuid(),
                                .SortId = 1,
                                .Typ = 1
                            })
            End If

            If Not String.IsNullOrWhiteSpace(customer.Telefone3) Then
                contacts.Add(New AnsprechpartnerKontakte() With {
                             .AnsprechpartnerUID = partner.AnsprechpartnerUID,
                             .GültigAb = partner.GültigAb,
                             .GültigBis = partner.GültigBis,
                             .Kontakt = customer.Telefone3,
                             .KontakUID = Guid.NewGuid(),
                             .SortId = 1,
                             .Typ = 2
                         })
            End If

            If Not String.IsNullOrWhiteSpace(customer.Email) Then
                contacts.Add(New AnsprechpartnerKontakte() With {
                             .AnsprechpartnerUID = partner.AnsprechpartnerUID,
                             .GültigAb = partner.GültigAb,
                             .GültigBis = partner.GültigBis,
                             .Kontakt = customer.Email,
                             .KontakUID = Guid.NewGuid(),
                             .SortId = 1,
                             .Typ = 10
                         })
            End If

            If Not String.IsNullOrWhiteSpace(customer.Fax) Then
                contacts.Add(New AnsprechpartnerKontakte() With {
                             .AnsprechpartnerUID = partner.AnsprechpartnerUID,
                             .GültigAb = partner.GültigAb,
                             .GültigBis = partner.GültigBis,
                             .Kontakt = customer.Fax,
                             .KontakUID = Guid.NewGuid(),
                             .SortId = 1,
                             .Typ = 20
                         })
            End If

            ' Returns the partner and contacts together so the caller can add them to whichever
            ' context is current.
            Return New NewPartnerResult() With {
                .Contacts = contacts,
                .Partner = partner
            }
        End Function
    End Class
End Namespace
