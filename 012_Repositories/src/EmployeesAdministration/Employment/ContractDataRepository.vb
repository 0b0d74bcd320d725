' Tracks pending inserts, updates and deletions of employment contract data in memory and writes
' them to the ADR_Beschäftigungsvertragsdaten table in one Entity Framework context on save. Add,
' MarkAsChanged and Delete only record intent in three sets. SaveChanges applies changes, then
' deletions, then inserts, commits, and clears the sets. GetContractData reads pending objects
' first, then the database, and registers a blank record as added when nothing exists, so the next
' save inserts it.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.EmployeesAdministration.Employment

Namespace EmployeesAdministration.Employment


    Public Class ContractDataRepository
        Implements IContractDataRepository

        ''' <summary>
        ''' Invoked once per save or read, so each operation gets its own short-lived context rather
        ''' than one kept for the repository's lifetime.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Objects whose field values should overwrite their existing rows on save.
        ''' </summary>
        Private _changed As HashSet(Of ContractData) = New HashSet(Of ContractData)
        ''' <summary>
        ''' Deletions are kept by employment UID only, because deleting needs just the key.
        ''' </summary>
        Private _deleted As HashSet(Of Guid) = New HashSet(Of Guid)
        ''' <summary>
        ''' New objects to insert; an object removed by Delete before saving is never written.
        ''' </summary>
        Private _added As HashSet(Of ContractData) = New HashSet(Of ContractData)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If

            Me._contextFactory = contextFactory
        End Sub

#Region "Repository methods"

        Public Sub Add(contractData As ContractData) Implements IContractDataRepository.Add
            ' Null and already pending objects are ignored, so repeated calls register an object
            ' once.
            If contractData Is Nothing OrElse Me._added.Contains(contractData) Then
                Return
            End If

            Me._added.Add(contractData)
        End Sub

        Public Sub Delete(contractData As ContractData) Implements IContractDataRepository.Delete
            If contractData Is Nothing Then
                Return
            End If

            ' An object that was never saved needs no database delete, so dropping the pending
            ' insert is enough; otherwise its UID is queued for deletion.
            If Me._added.Contains(contractData) Then
                Me._added.Remove(contractData)
            Else
                Me._deleted.Add(contractData.EmploymentUID)
            End If

            ' A deleted object must not also be updated, so any pending change for it is
            ' discarded.
            Me._changed.Remove(contractData)
        End Sub

        Public Sub MarkAsChanged(contractData As ContractData) Implements IContractDataRepository.MarkAsChanged
            ' Null and already marked objects are ignored; marking a pending new object is
            ' harmless because the update step finds no row for it and skips it.
            If contractData Is Nothing OrElse Me._changed.Contains(contractData) Then
                Return
            End If

            Me._changed.Add(contractData)
        End Sub

        ''' <summary>
        ''' Discards all pending work without touching the database; also called after a successful
        ''' save so the same changes are not written twice.
        ''' </summary>
        Public Sub ClearChanges() Implements IContractDataRepository.ClearChanges
            Me._added.Clear()
            Me._changed.Clear()
            Me._deleted.Clear()
        End Sub

        Public Sub SaveChanges() Implements IContractDataRepository.SaveChanges
            ' If any step throws, ClearChanges is never reached and the pending sets survive, so
            ' the caller can retry the save.
            Using context As Entities = Me._contextFactory.Invoke()
                context.Database.Connection.Open()
                Me.SaveChanges(context)
                context.SaveChanges()
                Me.ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages the pending work in a caller-supplied context without committing or clearing it;
        ''' a caller using this overload must call context.SaveChanges and then ClearChanges itself.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If Me._changed.Count > 0 Then
                Me.SaveChangedContractDatas(context)
            End If

            If Me._deleted.Count > 0 Then
                Me.SaveDeletedContractDatas(context)
            End If

            If Me._added.Count > 0 Then
                Me.SaveNewContractDatas(context)
            End If
        End Sub

        ''' <summary>
        ''' Loads every matching row in one query and copies all model fields onto it; the context
        ''' tracks the loaded entities, so the assignments become UPDATE statements at commit.
        ''' </summary>
        Private Sub SaveChangedContractDatas(context As Entities)
            Dim employmentUIDs As IEnumerable(Of Guid) = Me._changed.Select(Function(x) x.EmploymentUID)

            ' Keyed by employment UID, so one row per employment is expected; ToDictionary throws
            ' if two rows share a UID.
            Dim dict As Dictionary(Of Guid, ADR_Beschäftigungsvertragsdaten) =
                context.ADR_BeschäftigungsvertragsdatenSet _
                       .Where(Function(x) employmentUIDs.Contains(x.BeschäftigungUID)) _
                       .ToDictionary(Function(x) x.BeschäftigungUID, Function(x) x)

            Dim adrEmployment As ADR_Beschäftigungsvertragsdaten = Nothing

            For Each contractData As ContractData In Me._changed
                ' A changed object with no stored row, for example one that is also pending as
                ' new, is skipped here and left to the insert step.
                If dict.TryGetValue(contractData.EmploymentUID, adrEmployment) Then
                    adrEmployment.EntlohnungsmodellUID = contractData.PaymentModelUID
                    adrEmployment.Wochenstunden = contractData.HoursPerWeek
                    adrEmployment.Wochentage = contractData.DaysPerWeek
                    adrEmployment.Monatsstunden = contractData.HoursPerMonths
                    adrEmployment.AnzahlInklusivüberstunden = contractData.IncludedOvertimeHours
                    adrEmployment.Gehalt = contractData.Wage
                    adrEmployment.StandardStundenlohn = contractData.DefaultHourlyWage
                    adrEmployment.StandardStundenkosten = contractData.DefaultHourlyCosts
                    adrEmployment.StandardStundenpunkte = contractData.DefaultHourlyPoints
                    adrEmployment.SNFBasis = contractData.PremiumPayBase
                    adrEmployment.Abschlagsstundenlohn = contractData.AdvanceHourlyWage
                    adrEmployment.Zahlweg = contractData.PaymentMethod
                    adrEmployment.BLZ = contractData.BankCodeNumber
                    adrEmployment.BIC = contractData.BIC
                    adrEmployment.Bankname = contractData.BankName
                    adrEmployment.Konto = contractData.AccountNumber
                    adrEmployment.IBAN = contractData.IBAN
                    adrEmployment.Monatsgehalt = contractData.MonthlySalary
                    adrEmployment.Sonderzahlung1 = contractData.SpecialPayment1
                    adrEmployment.Sonderzahlung2 = contractData.SpecialPayment2
                    adrEmployment.Sonderzahlung3 = contractData.SpecialPayment3
                    adrEmployment.ArbeitsgeberNebenkosten = contractData.EmployerAdditionalCosts
                    adrEmployment.MonatskostenAbrechnung = contractData.MonthlyCostsPayoff
                    adrEmployment.MonatskostenVerwaltung = contractData.MonthlyCostsAdministration
                    adrEmployment.MonatskostenSachbezug = contractData.MonthlyCostsNonMonetaryRemuneration
                    adrEmployment.MonatskostenSonstige = contractData.MonthlyCostsOther
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds stub entities holding only the key and marks them Deleted, so Entity Framework
        ''' deletes by key without loading the rows first.
        ''' </summary>
        Private Sub SaveDeletedContractDatas(context As Entities)
            Dim deletedEntitites As IEnumerable(Of ADR_Beschäftigungsvertragsdaten) =
                Me._deleted.Select(Function(d) New ADR_Beschäftigungsvertragsdaten() With {
                    .BeschäftigungUID = d
                })

            ' The Select is lazy; each stub is created and attached as the loop enumerates it.
            For Each entry As ADR_Beschäftigungsvertragsdaten In deletedEntitites
                context.Entry(entry).State = EntityState.Deleted
            Next
        End Sub

        ''' <summary>
        ''' Maps every pending object to a new entity with the same field mapping as the update
        ''' step; AddRange marks them all as Added for the caller's commit.
        ''' </summary>
        Private Sub SaveNewContractDatas(context As Entities)
            Dim newEntities As IEnumerable(Of ADR_Beschäftigungsvertragsdaten) =
                Me._added.Select(Function(a) New ADR_Beschäftigungsvertragsdaten() With {
                    .BeschäftigungUID = a.EmploymentUID,
                    .EntlohnungsmodellUID = a.PaymentModelUID,
                    .Wochenstunden = a.HoursPerWeek,
                    .Wochentage = a.DaysPerWeek,
                    .Monatsstunden = a.HoursPerMonths,
                    .AnzahlInklusivüberstunden = a.IncludedOvertimeHours,
                    .Gehalt = a.Wage,
                    .StandardStundenlohn = a.DefaultHourlyWage,
                    .StandardStundenkosten = a.DefaultHourlyCosts,
                    .StandardStundenpunkte = a.DefaultHourlyPoints,
                    .SNFBasis = a.PremiumPayBase,
                    .Abschlagsstundenlohn = a.AdvanceHourlyWage,
                    .Zahlweg = a.PaymentMethod,
                    .BLZ = a.BankCodeNumber,
                    .BIC = a.BIC,
                    .Bankname = a.BankName,
                    .Konto = a.AccountNumber,
                    .IBAN = a.IBAN,
                    .Monatsgehalt = a.MonthlySalary,
                    .Sonderzahlung1 = a.SpecialPayment1,
                    .Sonderzahlung2 = a.SpecialPayment2,
                    .Sonderzahlung3 = a.SpecialPayment3,
                    .ArbeitsgeberNebenkosten = a.EmployerAdditionalCosts,
                    .MonatskostenAbrechnung = a.MonthlyCostsPayoff,
                    .MonatskostenVerwaltung = a.MonthlyCostsAdministration,
                    .MonatskostenSachbezug = a.MonthlyCostsNonMonetaryRemuneration,
                    .MonatskostenSonstige = a.MonthlyCostsOther
                })

            context.ADR_BeschäftigungsvertragsdatenSet.AddRange(newEntities)
        End Sub

        ''' <summary>
        ''' Returns the caller's pending object when one exists, so unsaved edits are seen instead
        ''' of stale database values.
        ''' </summary>
        Public Function GetContractData(employmentUID As Guid) As ContractData Implements IContractDataRepository.GetContractData
            ' Union removes an object present in both sets; if both hold different objects with
            ' this UID, the first one found wins.
            Dim contractData As ContractData = Me._changed.Union(Me._added).Where(Function(x) x.EmploymentUID = employmentUID).FirstOrDefault()

            If contractData IsNot Nothing Then
                Return contractData
            End If

            ' A database match is a fresh, untracked object; edits to it persist only after the
            ' caller passes it to MarkAsChanged.
            Using context As Entities = Me._contextFactory.Invoke().SetAsReadOnly()
                ' GetContractDatas returns an IQueryable, so this filter runs in the database and
                ' only one row is materialized.
                contractData = Me.GetContractDatas(context).
                                       FirstOrDefault(Function(x) x.EmploymentUID = employmentUID)
            End Using

            ' Pending deletions are not consulted, so a UID queued for deletion but not yet saved
            ' is still returned from the database.
            If contractData Is Nothing Then
                ' Example: for a UID with no row, a blank object carrying only that UID is created
                ' and queued as added; a second call with the same UID returns this same object
                ' from the pending set.
                contractData = New ContractData() With {
                    .EmploymentUID = employmentUID
                }

                Me.Add(contractData)
            End If

            Return contractData
        End Function

        ''' <summary>
        ''' Projects table rows into models inside the query, so callers can add filters that still
        ''' translate to SQL; the stored payment method value is cast to ZahlwegEnum.
        ''' </summary>
        Private Function GetContractDatas(context As Entities) As IQueryable(Of ContractData)
            Return context.ADR_BeschäftigungsvertragsdatenSet _
                          .Select(Function(c) New ContractData() With {
                              .EmploymentUID = c.BeschäftigungUID,
                              .PaymentModelUID = c.EntlohnungsmodellUID,
                              .HoursPerWeek = c.Wochenstunden,
                              .DaysPerWeek = c.Wochentage,
                              .HoursPerMonths = c.Monatsstunden,
                              .IncludedOvertimeHours = c.AnzahlInklusivüberstunden,
                              .Wage = c.Gehalt,
                              .DefaultHourlyWage = c.StandardStundenlohn,
                              .DefaultHourlyCosts = c.StandardStundenkosten,
                              .DefaultHourlyPoints = c.StandardStundenpunkte,
                              .PremiumPayBase = c.SNFBasis,
                              .AdvanceHourlyWage = c.Abschlagsstundenlohn,
                              .PaymentMethod = CType(c.Zahlweg, ZahlwegEnum),
                              .BankCodeNumber = c.BLZ,
                              .BIC = c.BIC,
                              .BankName = c.Bankname,
                              .AccountNumber = c.Konto,
                              .IBAN = c.IBAN,
                              .MonthlySalary = c.Monatsgehalt,
                              .SpecialPayment1 = c.Sonderzahlung1,
                              .SpecialPayment2 = c.Sonderzahlung2,
                              .SpecialPayment3 = c.Sonderzahlung3,
                              .EmployerAdditionalCosts = c.ArbeitsgeberNebenkosten,
                              .MonthlyCostsPayoff = c.MonatskostenAbrechnung,
                              .MonthlyCostsAdministration = c.MonatskostenVerwaltung,
                              .MonthlyCostsNonMonetaryRemuneration = c.MonatskostenSachbezug,
                              .MonthlyCostsOther = c.MonatskostenSonstige
                          })
        End Function

#End Region
    End Class


End Namespace
