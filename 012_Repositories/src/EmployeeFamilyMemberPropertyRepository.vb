' Keeps pending additions, edits and deletions of family member properties in memory and writes
' them to the database in one batch. Add, Delete and MarkAsChanged fill three sets, and
' SaveChanges applies edits, then deletions, then inserts to a fresh context, commits, and clears
' the sets. The overload that takes a context lets a caller put these writes into its own unit of
' work. GetAllFamilyMembersProperties lays pending local items over stored rows, so reads already
' reflect uncommitted changes.
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration.Employee

Public Class EmployeeFamilyMemberPropertyRepository
  Implements IFamilyMemberPropertyRepository

  ''' <summary>
  ''' Each call yields a new context, which the caller disposes through Using.
  ''' </summary>
  Private _contextFactory As Func(Of Entities)
  Private _changed As HashSet(Of FamilyMemberProperty) = New HashSet(Of FamilyMemberProperty)
  ''' <summary>
  ''' Holds keys only, because a deletion needs nothing but the key of the stored row.
  ''' </summary>
  Private _deleted As HashSet(Of Guid) = New HashSet(Of Guid)
  Private _added As HashSet(Of FamilyMemberProperty) = New HashSet(Of FamilyMemberProperty)

  Sub New(contextFactory As Func(Of Entities))

    If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
    _contextFactory = contextFactory

  End Sub

  Public Sub Add(familyMemberProperty As FamilyMemberProperty) Implements IFamilyMemberPropertyRepository.Add
    ' Adding the same item twice keeps a single entry, and nothing reaches the database before
    ' SaveChanges.
    If familyMemberProperty IsNot Nothing AndAlso Not _added.Contains(familyMemberProperty) Then
      _added.Add(familyMemberProperty)
    End If
  End Sub

  Public Sub Delete(familyMemberProperty As FamilyMemberProperty) Implements IFamilyMemberPropertyRepository.Delete
    If familyMemberProperty IsNot Nothing Then
      ' An item that was added and not yet saved is simply dropped, so neither an insert nor a
      ' delete is sent for it.
      If _added.Contains(familyMemberProperty) Then
        _added.Remove(familyMemberProperty)
      Else
        _deleted.Add(familyMemberProperty.FamilyMemberPropertyUID)
      End If
      ' Dropping the item from the changed set stops a deleted item from also being updated.
      _changed.Remove(familyMemberProperty)
    End If
  End Sub

  Public Sub MarkAsChanged(familyMemberProperty As FamilyMemberProperty) Implements IFamilyMemberPropertyRepository.MarkAsChanged
    ' An item that is both added and marked changed is normally written by the insert alone, since
    ' the update step finds no stored row for it.
    If familyMemberProperty IsNot Nothing AndAlso Not _changed.Contains(familyMemberProperty) Then
      _changed.Add(familyMemberProperty)
    End If
  End Sub

  Public Sub ClearChanges() Implements IFamilyMemberPropertyRepository.ClearChanges
    _changed.Clear()
    _deleted.Clear()
    _added.Clear()
  End Sub

  Public Sub SaveChanges() Implements IFamilyMemberPropertyRepository.SaveChanges
    Using context As Entities = _contextFactory.Invoke()
      ' Opening the connection explicitly keeps one connection open for all the context's work in
      ' this save.
      context.Database.Connection.Open()
      SaveChanges(context)
      context.SaveChanges()
      ' The sets are cleared only after the commit succeeds, so if context.SaveChanges throws, the
      ' pending changes remain.
      ClearChanges()
    End Using
  End Sub

  ''' <summary>
  ''' This overload neither commits nor clears, so the caller must call context.SaveChanges and then
  ''' ClearChanges, or a later save repeats the same writes.
  ''' </summary>
  Public Sub SaveChanges(context As Entities)
    If _changed.Count > 0 Then
      SaveChangedFamilyMemberProperty(context)
    End If
    If _deleted.Count > 0 Then
      SaveDeletedFamilyMemberProperty(context)
    End If
    If _added.Count > 0 Then
      SaveNewFamilyMemberProperty(context)
    End If
  End Sub

  Private Sub SaveChangedFamilyMemberProperty(context As Entities)
    Dim changedGuids = _changed.Select(Function(x) x.FamilyMemberPropertyUID)
    ' One query loads every stored row for the changed items, keyed by ZuweisungUID.
    Dim dbPropertyUIDs = context.ADR_FamilienmitgliedPropertiesSet _
                          .Where(Function(x) changedGuids.Contains(x.ZuweisungUID)) _
                          .ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)

    Dim dbProperties As ADR_FamilienmitgliedProperties = Nothing
    For Each changedProperty In _changed
      ' A changed item with no stored row, such as one removed elsewhere, is skipped without an
      ' error.
      If dbPropertyUIDs.TryGetValue(changedProperty.FamilyMemberPropertyUID, dbProperties) Then
        dbProperties.Bemerkung = changedProperty.Note
        dbProperties.FamilienmitgliedUID = changedProperty.FamilyMemberUID
        dbProperties.PropertyUID = changedProperty.PropertyUID
        dbProperties.Wert = changedProperty.Value
        dbProperties.ZuweisungUID = changedProperty.FamilyMemberPropertyUID
      End If
    Next
  End Sub

  Private Sub SaveDeletedFamilyMemberProperty(context As Entities)
    ' Builds key-only stubs and marks them Deleted, so stored rows are removed without being
    ' loaded first. Only the key ZuweisungUID is kept for deletions.
    Dim deletedFamilyMemberProperty As List(Of ADR_FamilienmitgliedProperties) = _deleted.Select(Function(x) New ADR_FamilienmitgliedProperties With {.ZuweisungUID = x}).ToList()
    For Each dfp In deletedFamilyMemberProperty
      ' Marking each stub Deleted makes the commit issue a delete by key for each pending key.
      context.Entry(dfp).State = Entity.EntityState.Deleted
    Next
  End Sub

  Private Sub SaveNewFamilyMemberProperty(context As Entities)
    ' The projection is lazy and is only evaluated when AddRange enumerates it.
    Dim newProperties = _added.Select(Function(a) New ADR_FamilienmitgliedProperties With {
                                                                            .PropertyUID = a.PropertyUID,
                                                                            .FamilienmitgliedUID = a.FamilyMemberUID,
                                                                            .Bemerkung = a.Note,
                                                                            .ZuweisungUID = a.FamilyMemberPropertyUID,
                                                                            .Wert = a.Value
                                                                          })

    context.ADR_FamilienmitgliedPropertiesSet.AddRange(newProperties)
  End Sub

  ''' <summary>
  ''' Only properties whose FamilyMemberUID appears in familyMemberUIDs are returned, so an empty
  ''' list gives an empty result.
  ''' </summary>
  Function GetAllFamilyMembersProperties(familyMemberUIDs As List(Of Guid)) As IEnumerable(Of FamilyMemberProperty) Implements IFamilyMemberPropertyRepository.GetAllFamilyMembersProperties

    Dim dbList As IEnumerable(Of FamilyMemberProperty)
    Using context As Entities = _contextFactory.Invoke.SetAsReadOnly()

      ' Local changed and added items take precedence. Stored rows with the same ZuweisungUID, or
      ' pending deletion, are excluded below.
      Dim localFamilyMemberPropertyList = _changed _
                                                  .Union(_added) _
                                                  .Where(Function(x) familyMemberUIDs.Contains(x.FamilyMemberUID))

      ' These keys are removed from the query. For example, if stored row K is in the changed set,
      ' the local copy of K is returned instead; if K is pending deletion, nothing is returned for
      ' K.
      Dim localProperties = localFamilyMemberPropertyList _
                                                        .Select(Function(x) x.FamilyMemberPropertyUID) _
                                                        .Union(_deleted) _
                                                        .ToList()

      Dim dbFamilyMemberProperty = context.ADR_FamilienmitgliedPropertiesSet _
                                          .Where(Function(fp) familyMemberUIDs.Contains(fp.FamilienmitgliedUID) _
                                                             AndAlso Not localProperties.Contains(fp.ZuweisungUID)) _
                                          .Select(Function(fp) New FamilyMemberProperty With {
                                                                          .PropertyUID = fp.PropertyUID,
                                                                          .FamilyMemberPropertyUID = fp.ZuweisungUID,
                                                                          .FamilyMemberUID = fp.FamilienmitgliedUID,
                                                                          .Note = fp.Bemerkung,
                                                                          .Value = fp.Wert
                                                                        }).ToList()

      ' The query was materialized by ToList before the context is disposed. The local part stays
      ' lazy, so the sets are read only when the caller enumerates the result.
      dbList = localFamilyMemberPropertyList.Union(dbFamilyMemberProperty)
    End Using

    Return dbList
  End Function

End Class
