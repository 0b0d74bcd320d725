Imports Models.Events
Imports HumanResourcesEnums

Namespace Events
  Public Class ForeignMemberRepository
    Implements IForeignMemberRepository
#Region "Constructors"    
    Public Sub New(ContextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
      If ContextFactory Is Nothing Then Throw New ArgumentNullException("ContextFactory")
      _contextFactory = ContextFactory
    End Sub
#End Region

#Region "Variables"
    Private ReadOnly _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
    Private ReadOnly _changedForeignMembers As New HashSet(Of ForeignMember)
    Private ReadOnly _deletedForeignMembers As New HashSet(Of Guid)
    Private ReadOnly _newForeignMembers As New HashSet(Of ForeignMember)
#End Region

#Region "Methods"
#Region "Interface IForeignMemberRepository"
    Public Sub Add(foreignMember As ForeignMember) Implements IForeignMemberRepository.Add
      If foreignMember IsNot Nothing AndAlso Not _newForeignMembers.Contains(foreignMember) Then _newForeignMembers.Add(foreignMember)
    End Sub

    Public Sub Delete(foreignMember As ForeignMember) Implements IForeignMemberRepository.Delete
      If foreignMember IsNot Nothing Then
        ' A member that was added and deleted before saving never reaches the database, so no
        ' delete is queued for it.
        If _newForeignMembers.Contains(foreignMember) Then
          _newForeignMembers.Remove(foreignMember)
        Else
          _deletedForeignMembers.Add(foreignMember.ForeignMemberUID)
        End If
        ' Dropping the member from the changed set keeps an update from being applied to a row
        ' that is being deleted or was never saved.
        _changedForeignMembers.Remove(foreignMember)
      End If
    End Sub

    Public Sub MarkAsChanged(foreignMember As ForeignMember) Implements IForeignMemberRepository.MarkAsChanged
      If foreignMember IsNot Nothing AndAlso Not _changedForeignMembers.Contains(foreignMember) Then _changedForeignMembers.Add(foreignMember)
    End Sub
#End Region

#Region "Interface IRepository"
    Public Sub ClearChanges() Implements Models.IRepository.ClearChanges, IForeignMemberRepository.ClearChanges
      _changedForeignMembers.Clear()
      _deletedForeignMembers.Clear()
      _newForeignMembers.Clear()
    End Sub

    Public Sub SaveChanges() Implements Models.IRepository.SaveChanges, IForeignMemberRepository.SaveChanges
      Using Context As Lorvator.DataModels.HumanResources.Entities = _contextFactory.Invoke()
        ' The connection is opened by hand so that the context keeps it open through the lookups
        ' and the final save, and closes it only when disposed.
        Context.Database.Connection.Open()
        SaveChanges(Context)
        Context.SaveChanges()
        ' This runs only if the save succeeded. When it throws, the pending sets are kept so a
        ' retry sends the same changes.
        ClearChanges()
      End Using
    End Sub

    ''' <summary>
    ''' Only stages the pending changes on the given context. The caller must call
    ''' Context.SaveChanges and then ClearChanges, because the pending sets are not cleared here.
    ''' </summary>
    Public Sub SaveChanges(Context As Lorvator.DataModels.HumanResources.Entities) Implements Models.IRepository.SaveChanges
      ' Changed members that were also added since the last save have no row yet, so the update
      ' step skips them and the insert step writes their current values.
      If _changedForeignMembers.Count > 0 Then SaveChangedForeignMembers(Context)
      If _deletedForeignMembers.Count > 0 Then SaveDeletedForeignMembers(Context)
      If _newForeignMembers.Count > 0 Then SaveNewForeignMembers(Context)
    End Sub

    Private Sub SaveChangedForeignMembers(context As Lorvator.DataModels.HumanResources.Entities)

      Dim ModifiedIds As IEnumerable(Of Guid) = _changedForeignMembers.Select(Function(x) x.ForeignMemberUID)
      Dim DbForeignMembers As Dictionary(Of Guid, Lorvator.DataModels.HumanResources.Fremdteilnehmer) = context.FremdteilnehmerSet.Where(Function(x) ModifiedIds.Contains(x.FremdteilnehmerUID)).ToDictionary(Function(x) x.FremdteilnehmerUID, Function(x) x)
      Dim Temp As Lorvator.DataModels.HumanResources.Fremdteilnehmer = Nothing
      For Each member In _changedForeignMembers
        ' Changed members with no matching row are skipped silently.
        If DbForeignMembers.TryGetValue(member.ForeignMemberUID, Temp) Then
          With Temp
            .Anrede = member.Salutation
            .Email = member.EMail
            .FremdteilnehmerUID = member.ForeignMemberUID
            .Funktion = member.Function
            .Geburtsdatum = member.Birthdate
            .Geschlecht = member.Gender
            .Nachname = member.LastName
            .Notiz = member.Note
            .Ort = member.Place
            .PLZ = member.PLZ
            .Quellinfo = member.SourceInfo
            .Rufname = member.CallName
            .Strasse = member.Street
            .Telefon1 = member.Phone1
            .Telefon2 = member.Phone2
            .Vorname = member.FirstName
          End With
        End If
      Next
    End Sub

    Private Sub SaveDeletedForeignMembers(Context As Lorvator.DataModels.HumanResources.Entities)
      Context.FremdteilnehmerSet.RemoveRange(Context.FremdteilnehmerSet.Where(Function(x) _deletedForeignMembers.Contains(x.FremdteilnehmerUID)).ToList)
    End Sub

    Private Sub SaveNewForeignMembers(Context As Lorvator.DataModels.HumanResources.Entities)
      Dim NewModels As IEnumerable(Of Lorvator.DataModels.HumanResources.Fremdteilnehmer) =
        _newForeignMembers.Select(Function(x) New Lorvator.DataModels.HumanResources.Fremdteilnehmer With {.Anrede = x.Salutation, .Email = x.EMail, .FremdteilnehmerUID = x.ForeignMemberUID, .Funktion = x.Function, .Geburtsdatum = x.Birthdate, .Geschlecht = x.Gender, .Nachname = x.LastName, .Notiz = x.Note, .Ort = x.Place, .PLZ = x.PLZ, .Quellinfo = x.SourceInfo, .Rufname = x.CallName, .Strasse = x.Street, .Telefon1 = x.Phone1, .Telefon2 = x.Phone2, .Vorname = x.FirstName})
      Context.FremdteilnehmerSet.AddRange(NewModels)
    End Sub
#End Region

#Region "Interface IForeignMemberService"
    Public Function GetForeignMember(id As Guid) As ForeignMember Implements IForeignMemberRepository.GetForeignMember
      ' Unsaved added or changed instances take priority over the database row, so callers see
      ' their pending edits. Returns Nothing when the id is found nowhere.
      Dim Result As ForeignMember = _newForeignMembers.FirstOrDefault(Function(x) x.ForeignMemberUID = id)
      If Result Is Nothing Then Result = _changedForeignMembers.FirstOrDefault(Function(x) x.ForeignMemberUID = id)
      If Result Is Nothing Then
        Using Context As Lorvator.DataModels.HumanResources.Entities = _contextFactory.Invoke()
          Result = GetForeignMembers(Context).FirstOrDefault(Function(x) x.ForeignMemberUID = id)
        End Using
      End If
      Return Result
    End Function

    ''' <summary>
    ''' The projection runs inside the query. The result must be enumerated before the context is
    ''' disposed.
    ''' </summary>
    Private Function GetForeignMembers(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of ForeignMember)

      Return context.FremdteilnehmerSet.Select(Function(x) New ForeignMember() With {.Birthdate = x.Geburtsdatum, .CallName = x.Rufname, .EMail = x.Email, .FirstName = x.Vorname, .ForeignMemberUID = x.FremdteilnehmerUID, .Function = x.Funktion, .Gender = x.Geschlecht, .LastName = x.Nachname, .Note = x.Notiz, .Phone1 = x.Telefon1, .Phone2 = x.Telefon2, .Place = x.Ort, .PLZ = x.PLZ, .Salutation = x.Anrede, .SourceInfo = x.Quellinfo, .Street = x.Strasse})
    End Function
#End Region
#End Region

  End Class
End Namespace
