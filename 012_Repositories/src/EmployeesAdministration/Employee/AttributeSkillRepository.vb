Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration.Employee

Namespace EmployeesAdministration.Employee
    ''' <summary>
    ''' The attributes and skills recorded for an employee (ADR_Properties), each with the name,
    ''' category, group, colour, type and value type of the company's attribute or skill it
    ''' records. Pending adds, changes and deletes are written by SaveChanges.
    ''' </summary>
    <RepositoryComponent>
    Public Class AttributeSkillRepository
        Inherits RepositoryBase(Of AttributeSkill)
        Implements IAttributeSkillRepository

        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Overrides Sub Add(attributeSkill As AttributeSkill) Implements IAttributeSkillRepository.Add
            MyBase.Add(attributeSkill)
        End Sub

        Public Overrides Sub Delete(attributeSkill As AttributeSkill) Implements IAttributeSkillRepository.Delete
            MyBase.Delete(attributeSkill)
        End Sub

        Public Overrides Sub MarkAsChanged(attributeSkill As AttributeSkill) Implements IAttributeSkillRepository.MarkAsChanged
            MyBase.MarkAsChanged(attributeSkill)
        End Sub

        Public Overrides Sub ClearChanges() Implements IAttributeSkillRepository.ClearChanges
            MyBase.ClearChanges()
        End Sub

        ''' <summary>
        ''' The employee's stored attributes and skills, the pending ones in place of their rows.
        ''' </summary>
        Public Function GetEmployeeAttributesSkills(employeeUID As Guid) As IEnumerable(Of AttributeSkill) Implements IAttributeSkillRepository.GetEmployeeAttributesSkills
            Dim pending = _changed.Concat(_deleted).Select(Function(x) x.EmployeeAttributeSkillUID).ToList()
            Using context = _contextFactory()
                context.SetAsReadOnly()
                Dim result = (From s In context.ADR_PropertiesSet
                              Where s.MitarbeiterUID = employeeUID AndAlso Not pending.Contains(s.MitarbeiterPropertyUID)
                              Join p In context.FST_PropertiesSet On s.PropertyUID Equals p.PropertyUID
                              Group Join c In context.FST_PropertyKategorienSet On p.PropertyKategorieUID Equals c.PropertyKategorieUID Into categories = Group
                              From category In categories.DefaultIfEmpty()
                              Group Join g In context.FST_PropertyGruppenSet On p.PropertyGruppeUID Equals g.PropertyGruppeUID Into groups = Group
                              From grp In groups.DefaultIfEmpty()
                              Select New AttributeSkill With {
                                  .EmployeeAttributeSkillUID = s.MitarbeiterPropertyUID, .EmployeeUID = s.MitarbeiterUID, .EmploymentUID = s.BeschäftigungUID,
                                  .CompanyAttributeSkillUID = s.PropertyUID, .CompanyAttributeSkillName = p.Bezeichnung,
                                  .CompanyAttributeSkillGroupUID = p.PropertyGruppeUID, .CompanyAttributeSkillGroup = grp.Bezeichnung,
                                  .CompanyAttributeSkillCategoryUID = p.PropertyKategorieUID, .CompanyAttributeSkillCategory = category.Bezeichnung,
                                  .CompanyAttributeSkillColor = p.Farbe, .CompanyAttributeSkillType = p.Typ, .CompanyAttributeSkillValueType = p.WertTyp, .CompanyAttributeSkillIcon = p.Icon,
                                  .Value = s.Wert, .Remark = s.Bemerkung, .ValidFrom = s.GültigAb, .ValidUntil = s.GültigBis, .RemindingOn = s.ErinnerungAm, .Storno = s.Storno,
                                  .KnowHow = s.Kenntnisstand, .Rating = s.Bewertung, .RatingText = s.BewertungText, .Progress = s.Fortschritt, .Target = s.Zielwert, .Points = s.Punkte}).ToList()
                result.AddRange(_changed.Concat(_added).Where(Function(x) x.EmployeeUID = employeeUID))
                Return result
            End Using
        End Function

        Public Overrides Sub SaveChanges() Implements IAttributeSkillRepository.SaveChanges
            Using context = _contextFactory()
                SaveChanges(context)
                context.SaveChanges()
            End Using
            ClearChanges()
        End Sub

        ''' <summary>
        ''' Stages the pending changes on the caller's context; the caller saves it.
        ''' </summary>
        Public Overrides Sub SaveChanges(context As Entities)
            If _changed.Count > 0 Then
                Dim ids = _changed.Select(Function(x) x.EmployeeAttributeSkillUID).ToList()
                Dim rows = context.ADR_PropertiesSet.Where(Function(x) ids.Contains(x.MitarbeiterPropertyUID)).ToDictionary(Function(x) x.MitarbeiterPropertyUID)
                Dim row As ADR_Properties = Nothing
                For Each attributeSkill In _changed
                    If rows.TryGetValue(attributeSkill.EmployeeAttributeSkillUID, row) Then CopyTo(attributeSkill, row)
                Next
            End If
            If _deleted.Count > 0 Then
                Dim ids = _deleted.Select(Function(x) x.EmployeeAttributeSkillUID).ToList()
                context.ADR_PropertiesSet.RemoveRange(context.ADR_PropertiesSet.Where(Function(x) ids.Contains(x.MitarbeiterPropertyUID)))
            End If
            For Each attributeSkill In _added
                Dim row As New ADR_Properties With {.MitarbeiterPropertyUID = attributeSkill.EmployeeAttributeSkillUID}
                CopyTo(attributeSkill, row)
                context.ADR_PropertiesSet.Add(row)
            Next
        End Sub

        Private Shared Sub CopyTo(attributeSkill As AttributeSkill, row As ADR_Properties)
            row.MitarbeiterUID = attributeSkill.EmployeeUID
            row.BeschäftigungUID = attributeSkill.EmploymentUID
            row.PropertyUID = attributeSkill.CompanyAttributeSkillUID
            row.Wert = attributeSkill.Value
            row.Bemerkung = attributeSkill.Remark
            row.GültigAb = attributeSkill.ValidFrom
            row.GültigBis = attributeSkill.ValidUntil
            row.ErinnerungAm = attributeSkill.RemindingOn
            row.Storno = attributeSkill.Storno
            row.Kenntnisstand = attributeSkill.KnowHow
            row.Bewertung = attributeSkill.Rating
            row.BewertungText = attributeSkill.RatingText
            row.Fortschritt = attributeSkill.Progress
            row.Zielwert = attributeSkill.Target
            row.Punkte = attributeSkill.Points
        End Sub
    End Class
End Namespace
