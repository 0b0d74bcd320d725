' Keeps unsaved additions, edits and deletions of employment tax data in memory and writes them to
' the database in one context when SaveChanges is called. Add, Delete and MarkAsChanged fill three
' pending sets: added objects, changed objects, and the UIDs of deleted rows. Delete cancels a
' pending add instead of recording a deletion. Reads lay the pending sets over the database rows,
' so callers see their unsaved work. Every save and read opens a fresh context from the factory,
' and the pending sets persist between calls until ClearChanges empties them, which SaveChanges
' does after a successful write.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports HumanResources
Imports HumanResourcesEnums
Imports ExtensionMethods
Imports Models.EmployeesAdministration.Employment

Namespace EmployeesAdministration.Employment

    Public Class TaxDataRepository : Implements Models.ITaxDataRepository

        ''' <summary>
        ''' Invoked once per save and once per read, so no context outlives a single call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Duplicates are dropped by the set's equality comparison of TaxData, so marking the same
        ''' object twice stores it once.
        ''' </summary>
        Private _changed As New HashSet(Of TaxData)
        ''' <summary>
        ''' Deletions are held by UID alone because the key is all SaveDeletedTaxDatas needs to
        ''' remove a row.
        ''' </summary>
        Private _deleted As New HashSet(Of Guid)
        Private _added As New HashSet(Of TaxData)

#Region " Constructor "

        Public Sub New(contextFactory As Func(Of Entities))
            ' Failing here surfaces a missing factory at construction instead of at the first save
            ' or read.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If
            _contextFactory = contextFactory
        End Sub

#End Region

#Region " Change Tracking "

        ''' <summary>
        ''' Adds a tax data to the tracked changes.
        ''' </summary>
        ''' <param name="taxData">The tax data.</param>
        Public Sub Add(taxData As TaxData) Implements Models.ITaxDataRepository.Add
            ' A null argument is ignored, and adding an object that is already pending has no
            ' effect.
            If taxData IsNot Nothing AndAlso Not _added.Contains(taxData) Then
                _added.Add(taxData)
            End If
        End Sub

        ''' <summary>
        ''' Removes an taxData from the tracked changes.
        ''' </summary>
        ''' <param name="taxData">The taxData.</param>
        Public Sub Delete(taxData As TaxData) Implements Models.ITaxDataRepository.Delete
            If taxData IsNot Nothing Then
                ' An object added and deleted before any save never reaches the database, so the
                ' pending add is dropped instead of queuing a delete for a row that does not
                ' exist.
                If _added.Contains(taxData) Then
                    _added.Remove(taxData)
                Else
                    _deleted.Add(taxData.TaxDataUID)
                End If
                ' Removing it from the changed set keeps the save from updating a row that is
                ' being deleted.
                _changed.Remove(taxData)
            End If
        End Sub

        ''' <summary>
        ''' Marks an taxData as changed.
        ''' </summary>
        ''' <param name="taxData">The taxData.</param>
        Public Sub MarkAsChanged(taxData As TaxData) Implements Models.ITaxDataRepository.MarkAsChanged
            ' A null argument is ignored, and marking an object that is already marked has no
            ' effect.
            If taxData IsNot Nothing AndAlso Not _changed.Contains(taxData) Then
                _changed.Add(taxData)
            End If
        End Sub

        ''' <summary>
        ''' Clears the tracked changes.
        ''' </summary>
        Public Sub ClearChanges() Implements Models.ITaxDataRepository.ClearChanges
            _added.Clear()
            _changed.Clear()
            _deleted.Clear()
        End Sub

        ''' <summary>
        ''' Saves the tracked changes to the database.
        ''' </summary>
        Public Sub SaveChanges() Implements Models.ITaxDataRepository.SaveChanges
            Using context = _contextFactory.Invoke
                ' Opening the connection explicitly lets the lookup query in SaveChangedTaxDatas
                ' and the final context.SaveChanges share one connection.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Runs only after context.SaveChanges returns, so a failed save leaves the pending
                ' sets intact for a retry.
                ClearChanges()
            End Using
        End Sub

#If DEBUG Then
        ''' <summary>
        ''' Stages pending changes onto a caller-supplied context without saving or clearing them;
        ''' the caller must call context.SaveChanges itself. It is public in DEBUG builds and Friend
        ''' otherwise.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
#Else
        Friend Sub SaveChanges(context As Entities)
#End If
            ' Changes are staged first, then deletions, then additions. The Count checks also skip
            ' the database lookup in SaveChangedTaxDatas when nothing is marked as changed.
            If _changed.Count > 0 Then
                SaveChangedTaxDatas(context)
            End If
            If _deleted.Count > 0 Then
                SaveDeletedTaxDatas(context)
            End If
            If _added.Count > 0 Then
                SaveNewTaxDatas(context)
            End If
        End Sub

        Private Sub SaveChangedTaxDatas(context As Entities)
            Dim ids = _changed.Select(Function(x) x.TaxDataUID)
            ' The rows are loaded through the tracking context, so assigning their properties
            ' below makes context.SaveChanges issue updates. The Contains on ids becomes a single
            ' query for all changed keys.
            Dim taxDatas = context.ADR_BeschäftigungenSTDatenSet _
                                  .Where(Function(x) ids.Contains(x.STUID)) _
                                  .ToDictionary(Function(x) x.STUID, Function(x) x)
            Dim modelTaxData As ADR_BeschäftigungenSTDaten = Nothing
            For Each changedTaxData In _changed
                ' A changed object without a database row, such as one still pending in the added
                ' set, is skipped here; SaveNewTaxDatas writes its current values instead.
                If taxDatas.TryGetValue(changedTaxData.TaxDataUID, modelTaxData) Then
                    modelTaxData.BeschäftigungUID = changedTaxData.EmploymentUID
                    modelTaxData.GültigAb = changedTaxData.ValidFrom
                    modelTaxData.SteuerID = changedTaxData.TaxId
                    modelTaxData.FANummer = changedTaxData.TaxOfficeNumber
                    modelTaxData.ZuständigesFinanzamt = changedTaxData.TaxOffice
                    ' TaxClass is converted to a nullable Integer, so an empty tax class is stored
                    ' as null. The two confession values are stored through CInt.
                    modelTaxData.Steuerklasse = CType(changedTaxData.TaxClass, Integer?)
                    modelTaxData.Konfession = CInt(changedTaxData.Confession)
                    modelTaxData.KonfessionEhegatte = CInt(changedTaxData.ConfessionSpouse)
                    modelTaxData.Kinderfreibetrag = changedTaxData.TaxExemptionChildren
                    modelTaxData.FreibetragJahr = changedTaxData.TaxExemptionYear
                    modelTaxData.FreibetragMonat = changedTaxData.TaxExemptionMonth
                    modelTaxData.FreibetragWoche = changedTaxData.TaxExemptionWeek
                    modelTaxData.FreibetragTag = changedTaxData.TaxExemptionDay
                    modelTaxData.HinzurechnungsbetragJahr = changedTaxData.TaxAdditionalAmountYear
                    modelTaxData.HinzurechnungsbetragMonat = changedTaxData.TaxAdditionalAmountMonth
                    modelTaxData.HinzurechnungsbetragWoche = changedTaxData.TaxAdditionalAmountWeek
                    modelTaxData.HinzurechnungsbetragTag = changedTaxData.TaxAdditionalAmountDay
                End If
            Next
        End Sub

        Private Sub SaveDeletedTaxDatas(context As Entities)
            ' Each stub entity carries only its key. Setting its state to Deleted makes the
            ' context delete by key without loading the row first. If a row is already gone,
            ' context.SaveChanges reports a concurrency error.
            Dim taxDatas = _deleted.Select(Function(d) New ADR_BeschäftigungenSTDaten With {.STUID = d})
            For Each modelTaxData In taxDatas
                context.Entry(modelTaxData).State = EntityState.Deleted
            Next
        End Sub

        Private Sub SaveNewTaxDatas(context As Entities)
            ' Uses the same column mapping as SaveChangedTaxDatas and also sets STUID, so the new
            ' row keeps the UID the caller assigned.
            Dim taxDatas = _added.Select(Function(t) New ADR_BeschäftigungenSTDaten With {.STUID = t.TaxDataUID,
                                                                                           .BeschäftigungUID = t.EmploymentUID,
                                                                                           .GültigAb = t.ValidFrom,
                                                                                           .SteuerID = t.TaxId,
                                                                                           .FANummer = t.TaxOfficeNumber,
                                                                                           .ZuständigesFinanzamt = t.TaxOffice,
                                                                                           .Steuerklasse = CType(t.TaxClass, Integer?),
                                                                                           .Konfession = CInt(t.Confession),
                                                                                           .KonfessionEhegatte = CInt(t.ConfessionSpouse),
                                                                                           .Kinderfreibetrag = t.TaxExemptionChildren,
                                                                                           .FreibetragJahr = t.TaxExemptionYear,
                                                                                           .FreibetragMonat = t.TaxExemptionMonth,
                                                                                           .FreibetragWoche = t.TaxExemptionWeek,
                                                                                           .FreibetragTag = t.TaxExemptionDay,
                                                                                           .HinzurechnungsbetragJahr = t.TaxAdditionalAmountYear,
                                                                                           .HinzurechnungsbetragMonat = t.TaxAdditionalAmountMonth,
                                                                                           .HinzurechnungsbetragWoche = t.TaxAdditionalAmountWeek,
                                                                                           .HinzurechnungsbetragTag = t.TaxAdditionalAmountDay})
            ' AddRange enumerates the deferred Select, building one new entity for each pending
            ' addition.
            context.ADR_BeschäftigungenSTDatenSet.AddRange(taxDatas)
        End Sub

#End Region

#Region " Entity Selection "

        ''' <summary>
        ''' Gets an employment tax data by its UID.
        ''' </summary>
        Public Function GetTaxData(taxDataUID As System.Guid) As TaxData Implements Models.ITaxDataRepository.GetTaxData
            ' Pending objects take precedence over stored rows, so an unsaved edit is returned
            ' instead of the database version.
            Dim result = _changed.Union(_added).Where(Function(x) x.TaxDataUID = taxDataUID).FirstOrDefault
            ' A UID pending deletion returns Nothing without querying. Example: Delete(x) followed
            ' by GetTaxData(x.TaxDataUID) returns Nothing even though the row still exists.
            If result Is Nothing AndAlso Not _deleted.Contains(taxDataUID) Then
                Using context = _contextFactory.Invoke.SetAsReadOnly
                    ' GetTaxDatas returns an unexecuted query, so FirstOrDefault runs in the
                    ' database and fetches at most one row.
                    result = GetTaxDatas(context) _
                                .FirstOrDefault(Function(x) x.TaxDataUID = taxDataUID)
                End Using
            End If
            Return result
        End Function

        ''' <summary>
        ''' Gets all employment tax datas of a employment.
        ''' </summary>
        Public Function GetEmploymentTaxDatas(employmentUID As System.Guid) _
                  As List(Of TaxData) Implements Models.ITaxDataRepository.GetEmploymentTaxDatas
            Dim result As List(Of TaxData)

            Using context = _contextFactory.Invoke.SetAsReadOnly
                ' Only pending objects of this employment are merged in. Deleted UIDs are joined
                ' to the exclusion list whatever employment they belong to.
                Dim changedAndAdded = _changed.Union(_added).Where(Function(x) x.EmploymentUID = employmentUID)
                Dim changedAndAddedIDs = changedAndAdded.Select(Function(x) x.TaxDataUID).Union(_deleted).ToList
                ' Database rows already held as unsaved edits or deletions are left out and the
                ' edited copies appended, so each ID appears once. Example: the database holds A and B, B is
                ' changed and C added, giving A, the edited B, and C.
                result = GetTaxDatas(context).
                        Where(Function(t) t.EmploymentUID = employmentUID AndAlso Not changedAndAddedIDs.Contains(t.TaxDataUID)).
                        ToList.
                        Union(changedAndAdded).ToList

            End Using

            ' Stored rows come first and pending objects follow; Union also removes any duplicate
            ' by TaxData equality.
            Return result
        End Function

        ''' <summary>
        ''' Returns a query instead of a list, so callers' Where and FirstOrDefault filters are
        ''' translated into SQL together with this projection onto TaxData.
        ''' </summary>
        Private Function GetTaxDatas(context As Entities) As IQueryable(Of TaxData)
            Dim modelTaxDatas = context.ADR_BeschäftigungenSTDatenSet
            Return From t In modelTaxDatas
                   Select New TaxData With {.TaxDataUID = t.STUID,
                                             .EmploymentUID = t.BeschäftigungUID,
                                             .ValidFrom = t.GültigAb,
                                             .TaxId = t.SteuerID,
                                             .TaxOfficeNumber = t.FANummer,
                                             .TaxOffice = t.ZuständigesFinanzamt,
                                             .TaxClass = t.Steuerklasse,
                                             .Confession = t.Konfession,
                                             .ConfessionSpouse = t.KonfessionEhegatte,
                                             .TaxExemptionChildren = t.Kinderfreibetrag,
                                             .TaxExemptionYear = t.FreibetragJahr,
                                             .TaxExemptionMonth = t.FreibetragMonat,
                                             .TaxExemptionWeek = t.FreibetragWoche,
                                             .TaxExemptionDay = t.FreibetragTag,
                                             .TaxAdditionalAmountYear = t.HinzurechnungsbetragJahr,
                                             .TaxAdditionalAmountMonth = t.HinzurechnungsbetragMonat,
                                             .TaxAdditionalAmountWeek = t.HinzurechnungsbetragWoche,
                                             .TaxAdditionalAmountDay = t.HinzurechnungsbetragTag}
        End Function

#End Region

    End Class

End Namespace
