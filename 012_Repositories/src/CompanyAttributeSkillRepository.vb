' Collects additions, edits and deletions of company attribute/skill models in memory and writes
' them to the database through an Entity Framework context. Add, MarkAsChanged and Delete only
' update three pending sets. GetAttributesSkills merges stored rows with those sets, so callers
' see unsaved state. SaveChanges applies edits, then deletions, then inserts on one fresh context,
' and clears the sets once that context has saved. The overload taking a context only stages the
' work, so its caller must run context.SaveChanges and ClearChanges itself.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources

Public Class CompanyAttributeSkillRepository
#Region "Felder"
    Implements Models.ICompanyAttributeSkillRepository

    ''' <summary>
    ''' Invoked once per read or save; each context it returns is disposed by the surrounding Using
    ''' block.
    ''' </summary>
    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    ''' <summary>
    ''' Each pending set ignores entries the model type's own equality treats as duplicates;
    ''' _deleted keeps only keys because removing a row needs nothing else.
    ''' </summary>
    Private _changed As New HashSet(Of Models.EmployeesAdministration.Company.AttributeSkill)
    Private _deleted As New HashSet(Of Guid)
    Private _added As New HashSet(Of Models.EmployeesAdministration.Company.AttributeSkill)
#End Region

#Region "Konstruktor"
    ''' <summary>
    ''' A missing factory fails here rather than on the first read or save.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If

        _contextFactory = contextFactory
    End Sub
#End Region

#Region "Methoden"
    ''' <summary>
    ''' Does not touch _deleted, so a model passed to Delete earlier stays queued for deletion.
    ''' </summary>
    Public Sub Add(attributeSkill As Models.EmployeesAdministration.Company.AttributeSkill) Implements Models.ICompanyAttributeSkillRepository.Add
        If attributeSkill IsNot Nothing Then
            If Not _added.Contains(attributeSkill) Then
                _added.Add(attributeSkill)
            End If
        End If
    End Sub

    Public Sub Delete(attributeSkill As Models.EmployeesAdministration.Company.AttributeSkill) Implements Models.ICompanyAttributeSkillRepository.Delete
        If attributeSkill Is Nothing Then
            Return
        End If

        ' A model still in _added was never stored, so deleting it just cancels the insert and
        ' queues no DELETE.
        If _added.Contains(attributeSkill) Then
            _added.Remove(attributeSkill)
        Else
            _deleted.Add(attributeSkill.AttributeSkillUID)
        End If

        ' Dropping the edit keeps a deleted model from being updated on save or returned by
        ' GetAttributesSkills.
        _changed.Remove(attributeSkill)
    End Sub

    ''' <summary>
    ''' Nothing and repeated calls for the same model are ignored.
    ''' </summary>
    Public Sub MarkAsChanged(attributeSkill As Models.EmployeesAdministration.Company.AttributeSkill) Implements Models.ICompanyAttributeSkillRepository.MarkAsChanged
        If attributeSkill IsNot Nothing Then
            If Not _changed.Contains(attributeSkill) Then
                _changed.Add(attributeSkill)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The attributes and skills of the given businesses and departments, with the names of
    ''' their category and group; the unsaved ones in place of their stored rows.
    ''' </summary>
    Public Function GetAttributesSkills(companyUIDs As List(Of Guid), departmentUIDs As List(Of Guid)) As IEnumerable(Of Models.EmployeesAdministration.Company.AttributeSkill) Implements Models.ICompanyAttributeSkillRepository.GetAttributesSkills
        Using context = _contextFactory()
            context.SetAsReadOnly()
            ' Stored rows with these keys are left out of the query. For example, if A was edited
            ' and B deleted, pending is {A, B}: A comes back from memory and B not at all.
            Dim pending = _changed.Select(Function(x) x.AttributeSkillUID).Union(_deleted).ToList()
            ' The group joins with DefaultIfEmpty act as left outer joins, so a property without a
            ' matching category or group is still returned, with that name empty.
            Dim result = (From p In context.FST_PropertiesSet
                          Where companyUIDs.Contains(p.BetriebUID) AndAlso departmentUIDs.Contains(p.AbteilungUID) AndAlso Not pending.Contains(p.PropertyUID)
                          Group Join c In context.FST_PropertyKategorienSet On p.PropertyKategorieUID Equals c.PropertyKategorieUID Into categories = Group
                          From category In categories.DefaultIfEmpty()
                          Group Join g In context.FST_PropertyGruppenSet On p.PropertyGruppeUID Equals g.PropertyGruppeUID Into groups = Group
                          From grp In groups.DefaultIfEmpty()
                          Select New Models.EmployeesAdministration.Company.AttributeSkill With {.AttributeSkillUID = p.PropertyUID, .Type = p.Typ,
                              .Scope = p.Gültigkeitsbereich, .Name = p.Bezeichnung, .ShortName = p.Kürzel, .CategoryUID = p.PropertyKategorieUID,
                              .Category = category.Bezeichnung, .GroupUID = p.PropertyGruppeUID, .Group = grp.Bezeichnung, .SortId = p.SortId,
                              .Color = p.Farbe, .Icon = p.Icon, .Remark = p.Hinweis, .CompanyUID = p.BetriebUID, .DepartmentUID = p.AbteilungUID,
                              .Active = p.Aktiv, .ValueType = p.WertTyp, .Storno = p.Storno, .SpeechUID = p.SpracheUID}).ToList()
            ' Union returns a model that is both added and changed only once. Pending models pass
            ' the same company and department filter, and they follow the stored rows in the list.
            result.AddRange(_changed.Union(_added).Where(Function(x) companyUIDs.Contains(x.CompanyUID) AndAlso departmentUIDs.Contains(x.DepartmentUID)))
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Discards pending work without writing it.
    ''' </summary>
    Public Sub ClearChanges() Implements Models.ICompanyAttributeSkillRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _added.Clear()
    End Sub

    Public Sub SaveChanges() Implements Models.ICompanyAttributeSkillRepository.SaveChanges
        Using context = _contextFactory.Invoke()
            ' An explicitly opened connection stays open until the context is disposed, so the
            ' loads and the save share it.
            context.Database.Connection.Open()
            SaveChanges(context)

            context.SaveChanges()
            ' Runs only after the database save succeeds; if it throws, the pending sets remain
            ' for another attempt.
            ClearChanges()
        End Using
    End Sub

    Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
        ' Each step only stages entities on the context; nothing reaches the database until the
        ' caller's context.SaveChanges.
        If _changed.Count > 0 Then SaveChangedCompanyAttributesSkills(context)
        If _deleted.Count > 0 Then SaveDeletedCompanyAttributesSkills(context)
        If _added.Count > 0 Then SaveNewCompanyAttributesSkills(context)
    End Sub

    Private Sub SaveChangedCompanyAttributesSkills(context As Lorvator.DataModels.HumanResources.Entities)
        Dim ids = _changed.Select(Function(x) x.AttributeSkillUID)
        ' One query loads every edited row, keyed by UID. A model whose row no longer exists is
        ' skipped silently by the TryGetValue below.
        Dim dbEntries = (From p In context.FST_PropertiesSet Where ids.Contains(p.PropertyUID)).ToDictionary(Function(x) x.PropertyUID, Function(x) x)
        ' Reused as the out target of TryGetValue on each pass.
        Dim dbEntry As Lorvator.DataModels.HumanResources.FST_Properties = Nothing

        For Each attributeSkill In _changed
            If dbEntries.TryGetValue(attributeSkill.AttributeSkillUID, dbEntry) Then
                dbEntry.Typ = attributeSkill.Type
                dbEntry.Gültigkeitsbereich = attributeSkill.Scope
                dbEntry.Bezeichnung = attributeSkill.Name
                dbEntry.Kürzel = attributeSkill.ShortName
                dbEntry.PropertyKategorieUID = attributeSkill.CategoryUID
                dbEntry.PropertyGruppeUID = attributeSkill.GroupUID
                dbEntry.SortId = attributeSkill.SortId
                dbEntry.Farbe = attributeSkill.Color
                dbEntry.Icon = attributeSkill.Icon
                dbEntry.Hinweis = attributeSkill.Remark
                dbEntry.BetriebUID = attributeSkill.CompanyUID
                dbEntry.AbteilungUID = attributeSkill.DepartmentUID
                dbEntry.Aktiv = attributeSkill.Active
                dbEntry.WertTyp = attributeSkill.ValueType
                dbEntry.Storno = attributeSkill.Storno
                dbEntry.SpracheUID = attributeSkill.SpeechUID
            End If
        Next
    End Sub

    Private Sub SaveDeletedCompanyAttributesSkills(context As Lorvator.DataModels.HumanResources.Entities)
        Dim deletedAttributesSkills = _deleted.Select(Function(id As Guid)
                                                          ' Builds a stub that carries only the key, so the
                                                          ' row can be removed without loading it first.
                                                          Return New Lorvator.DataModels.HumanResources.FST_Properties With {.PropertyUID = id}
                                                      End Function).ToList()

        For Each attributeSkill In deletedAttributesSkills
            ' Setting the state to Deleted attaches the stub, and the next save issues a DELETE by
            ' key.
            context.Entry(attributeSkill).State = EntityState.Deleted
        Next
    End Sub

    Private Sub SaveNewCompanyAttributesSkills(context As Lorvator.DataModels.HumanResources.Entities)
        ' The model's own AttributeSkillUID becomes the new row's key. The Select is lazy and runs
        ' when AddRange enumerates it.
        Dim properties = _added.Select(Function(a As Models.EmployeesAdministration.Company.AttributeSkill)
                                           Return New Lorvator.DataModels.HumanResources.FST_Properties With {
                                               .PropertyUID = a.AttributeSkillUID,
                                               .Typ = a.Type,
                                               .Gültigkeitsbereich = a.Scope,
                                               .Bezeichnung = a.Name,
                                               .Kürzel = a.ShortName,
                                               .PropertyKategorieUID = a.CategoryUID,
                                               .PropertyGruppeUID = a.GroupUID,
                                               .SortId = a.SortId,
                                               .Farbe = a.Color,
                                               .Icon = a.Icon,
                                               .Hinweis = a.Remark,
                                               .BetriebUID = a.CompanyUID,
                                               .AbteilungUID = a.DepartmentUID,
                                               .Aktiv = a.Active,
                                               .WertTyp = a.ValueType,
                                               .Storno = a.Storno,
                                               .SpracheUID = a.SpeechUID
                                               }
                                       End Function)

        ' Rows added here are inserted by the next context.SaveChanges.
        context.FST_PropertiesSet.AddRange(properties)
    End Sub
#End Region
End Class
