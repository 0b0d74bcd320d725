Imports System.Data.Entity
Imports System.Linq.Expressions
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
        Inherits RowsRepositoryBase(Of AttributeSkill, ADR_Properties)
        Implements IAttributeSkillRepository

        Public Sub New(contextFactory As Func(Of Entities))
            MyBase.New(contextFactory)
        End Sub

        ''' <summary>
        ''' Forwards to the base implementation so that the IAttributeSkillRepository member maps
        ''' onto it; Delete, MarkAsChanged, ClearChanges and SaveChanges below do the same.
        ''' </summary>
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
            ' The pending keys are read before the context opens and are passed into the query as
            ' a list, so Entity Framework turns Contains into an IN filter in SQL and leaves those
            ' stored rows out.
            Dim pending = GetPendingKeys()
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' The join to FST_PropertiesSet is an inner join, so a stored row whose
                ' PropertyUID has no company attribute row is dropped. Category and group use
                ' Group Join with DefaultIfEmpty, which makes them left joins. Because the
                ' projection runs in SQL, a missing group gives a null CompanyAttributeSkillGroup
                ' rather than an error. Example: a property whose PropertyGruppeUID has no group
                ' row still appears, with CompanyAttributeSkillGroupUID set and
                ' CompanyAttributeSkillGroup Nothing.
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
                ' Appended after ToList, so the filter runs in memory on the local items. Stored
                ' rows come first, then the changed items, then the added items of this employee.
                ' A changed item stands in for its stored row only when its key was among the
                ' pending keys left out above.
                result.AddRange(_changed.Concat(_added).Where(Function(x) x.EmployeeUID = employeeUID))
                Return result
            End Using
        End Function

        Public Overrides Sub SaveChanges() Implements IAttributeSkillRepository.SaveChanges
            MyBase.SaveChanges()
        End Sub

        ''' <summary>
        ''' Tells the base class which DbSet holds the rows it adds, updates and deletes.
        ''' </summary>
        Protected Overrides Function GetRows(context As Entities) As DbSet(Of ADR_Properties)
            Return context.ADR_PropertiesSet
        End Function

        ''' <summary>
        ''' This key and the row key below must give the same Guid for an item and its row.
        ''' EmployeeAttributeSkillUID pairs with MitarbeiterPropertyUID.
        ''' </summary>
        Protected Overrides Function GetKey(item As AttributeSkill) As Guid
            Return item.EmployeeAttributeSkillUID
        End Function

        Protected Overrides Function GetKey(row As ADR_Properties) As Guid
            Return row.MitarbeiterPropertyUID
        End Function

        ''' <summary>
        ''' Returned as an expression, not a delegate, so it can run inside a database query. There
        ''' keys.Contains becomes an IN list over MitarbeiterPropertyUID.
        ''' </summary>
        Protected Overrides Function HasKeyIn(keys As List(Of Guid)) As Expression(Of Func(Of ADR_Properties, Boolean))
            Return Function(x) keys.Contains(x.MitarbeiterPropertyUID)
        End Function

        ''' <summary>
        ''' Only the key is set here; every other stored column is written by CopyTo.
        ''' </summary>
        Protected Overrides Function NewRow(item As AttributeSkill) As ADR_Properties
            Return New ADR_Properties With {.MitarbeiterPropertyUID = item.EmployeeAttributeSkillUID}
        End Function

        ''' <summary>
        ''' Writes only the row's own columns. The company attribute's name, category, group,
        ''' colour, type, value type and icon are read through joins and never written back.
        ''' MitarbeiterPropertyUID is not touched, so an existing row keeps its key.
        ''' </summary>
        Protected Overrides Sub CopyTo(attributeSkill As AttributeSkill, row As ADR_Properties)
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
