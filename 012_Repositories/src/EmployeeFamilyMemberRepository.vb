' Buffers family member inserts, edits and deletions in memory and writes them to the database
' through a context taken from the injected factory. Add, MarkAsChanged and Delete only update
' three sets, and GetEmployeeFamilyMembers lays those pending objects over the stored rows so
' callers see unsaved state. SaveChanges applies edits, then deletions, then inserts on one
' context, and clears the sets only after the context's save returns, so a failed save keeps the
' pending work.
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration.Employee

Public Class EmployeeFamilyMemberRepository
    Implements IFamilyMemberRepository

    ' private fields
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Set membership follows FamilyMember's equality, which is by reference unless that type
    ''' overrides Equals.
    ''' </summary>
    Private _changed As HashSet(Of FamilyMember) = New HashSet(Of FamilyMember)
    ''' <summary>
    ''' Only keys are kept here, because a deletion needs nothing but the key.
    ''' </summary>
    Private _deleted As HashSet(Of Guid) = New HashSet(Of Guid)
    Private _added As HashSet(Of FamilyMember) = New HashSet(Of FamilyMember)


    ' constructor
    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If
        _contextFactory = contextFactory ' set injected context
    End Sub


    ' add new family member
    Public Sub Add(familyMember As FamilyMember) Implements IFamilyMemberRepository.Add
        If (familyMember IsNot Nothing) AndAlso (Not _added.Contains(familyMember)) Then _added.Add(familyMember)
    End Sub


    ' delete family member
    Public Sub Delete(familyMember As FamilyMember) Implements IFamilyMemberRepository.Delete
        If familyMember IsNot Nothing Then
            ' A member added and then deleted before saving is just dropped, so no delete is
            ' issued for a row that was never stored.
            If _added.Contains(familyMember) Then
                _added.Remove(familyMember)
            Else
                _deleted.Add(familyMember.FamilyMemberUID)
            End If
            ' Dropping the edit keeps the update step from touching a row that is being deleted.
            If _changed.Contains(familyMember) Then
                _changed.Remove(familyMember)
            End If
        End If
    End Sub

    ' mark family member as changed
    Public Sub MarkAsChanged(familyMember As FamilyMember) Implements IFamilyMemberRepository.MarkAsChanged
        ' A member both added and marked changed stays in both sets; on save the update step finds
        ' no stored row for it and skips it, and the insert writes it.
        If (familyMember IsNot Nothing) AndAlso (Not _changed.Contains(familyMember)) Then _changed.Add(familyMember)
    End Sub

    ' clear pending changes
    ''' <summary>
    ''' The family members of an employee with the names of their type and state, the unsaved ones
    ''' in place of their stored rows.
    ''' </summary>
    Public Function GetEmployeeFamilyMembers(employeeUID As Guid) As IEnumerable(Of FamilyMember) Implements IFamilyMemberRepository.GetEmployeeFamilyMembers
        Using context = _contextFactory()
            context.SetAsReadOnly()
            ' Rows with these UIDs are left out of the query, so deleted members disappear and
            ' edited ones are replaced by their in-memory objects below. Example: stored A, B, C
            ' with B edited, C deleted and D added gives A from the query, then B and D appended.
            Dim pending = _changed.Select(Function(x) x.FamilyMemberUID).Union(_deleted).ToList()
            ' Each Group Join with DefaultIfEmpty acts as a left join, so a member without a
            ' matching type or state is still returned.
            Dim result = (From member In context.ADR_FamilienmitgliederSet
                          Where member.MitarbeiterUID = employeeUID AndAlso Not pending.Contains(member.FamilienmitgliedUID)
                          Group Join t In context.TypenSet On member.TypUID Equals t.TypUID Into types = Group
                          From type In types.DefaultIfEmpty()
                          Group Join s In context.StatuswerteSet On member.StatusUID Equals s.StatusUID Into states = Group
                          From state In states.DefaultIfEmpty()
                          Select New FamilyMember With {.FamilyMemberUID = member.FamilienmitgliedUID, .EmployeeUID = member.MitarbeiterUID,
                              .FirstName = member.Vorname, .LastName = member.Name, .Nickname = member.Rufname, .Profession = member.Beruf,
                              .Note = member.Notiz, .Telefone1 = member.Telefon1, .Telefone2 = member.Telefon2, .Email = member.Email,
                              .NotificationLevel = member.Benachrichtigungslevel, .Birthday = member.GeburtsDatum,
                              .TypeUID = member.TypUID, .TypeName = type.Bezeichnung, .StateUID = member.StatusUID, .StateName = state.Bezeichnung}).ToList()
            ' Union returns an object that sits in both sets only once.
            result.AddRange(_changed.Union(_added).Where(Function(x) x.EmployeeUID = employeeUID))
            Return result
        End Using
    End Function

    Public Sub ClearChanges() Implements IFamilyMemberRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _added.Clear()
    End Sub


    ' save all pending changes in one transaction
    Public Sub SaveChanges() Implements IFamilyMemberRepository.SaveChanges
        Using context As Entities = _contextFactory.Invoke
            context.Database.Connection.Open
            SaveChanges(context)
            context.SaveChanges()
            ' Not reached if the save throws, so the pending work can be retried.
            ClearChanges() ' clear changes
        End Using
    End Sub


    ''' <summary>
    ''' Neither saves the context nor clears the sets; a caller using this overload must call the
    ''' context's SaveChanges and then ClearChanges itself.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changed.Count > 0 Then SaveChangedEmployeeFamilyMembers(context)
        If _deleted.Count > 0 Then SaveDeletedEmployeeFamilyMembers(context)
        If _added.Count > 0 Then SaveNewEmployeeFamilyMembers(context)
    End Sub


    ' save changed family members
    Private Sub SaveChangedEmployeeFamilyMembers(context As Entities)
        ' The matching stored rows are read in a single query and keyed by UID; buffered members
        ' with no stored row are skipped. MitarbeiterUID is not copied, so a changed EmployeeUID
        ' is not written.
        Dim ids As IEnumerable(Of Guid) = (From member In _changed Select member.FamilyMemberUID)
        Dim changed As Dictionary(Of Guid, ADR_Familienmitglieder) = (From member In context.ADR_FamilienmitgliederSet Where ids.Contains(member.FamilienmitgliedUID)).ToDictionary(Function(x) x.FamilienmitgliedUID, Function(x) x)
        Dim familyMember As ADR_Familienmitglieder = Nothing
        For Each item In _changed
            If changed.TryGetValue(item.FamilyMemberUID, familyMember) Then
                familyMember.GeburtsDatum = item.Birthday
                familyMember.Email = item.Email
                familyMember.Vorname = item.FirstName
                familyMember.Name = item.LastName
                familyMember.Rufname = item.Nickname
                familyMember.Notiz = item.Note
                familyMember.Benachrichtigungslevel = item.NotificationLevel
                familyMember.Beruf = item.Profession
                familyMember.StatusUID = item.StateUID
                familyMember.Telefon1 = item.Telefone1
                familyMember.Telefon2 = item.Telefone2
                familyMember.TypUID = item.TypeUID
            End If
        Next
    End Sub


    ' save deleted family members
    Private Sub SaveDeletedEmployeeFamilyMembers(context As Entities)
        ' Key-only entities marked Deleted let the context delete rows without loading them first.
        Dim familyMembers = (From id In _deleted Select New ADR_Familienmitglieder With {.FamilienmitgliedUID = id}).ToList()
        For Each member In familyMembers
            context.Entry(member).State = Entity.EntityState.Deleted
        Next
    End Sub


    ' save new family members
    Private Sub SaveNewEmployeeFamilyMembers(context As Entities)
        ' The query is deferred and only runs when AddRange reads it; the UID comes from the
        ' buffered object, so it must be set before Add.
        Dim familyMembers = From member In _added
        Select New ADR_Familienmitglieder With {
            .FamilienmitgliedUID = member.FamilyMemberUID,
            .Beruf = member.Profession,
            .GeburtsDatum = member.Birthday,
            .MitarbeiterUID = member.EmployeeUID,
            .Name = member.LastName,
            .Notiz = member.Note,
            .Rufname = member.Nickname,
            .StatusUID = member.StateUID,
            .TypUID = member.TypeUID,
            .Vorname = member.FirstName,
            .Benachrichtigungslevel = member.NotificationLevel,
            .Email = member.Email,
            .Telefon1 = member.Telefone1,
            .Telefon2 = member.Telefone2
        }
        context.ADR_FamilienmitgliederSet.AddRange(familyMembers)
    End Sub


End Class
