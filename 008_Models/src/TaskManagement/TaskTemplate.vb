' Describes a task template. It carries planning figures, priority, privacy and project-selection
' settings, text in plain, RTF and HTML form, and the names, icons and colors of its project,
' context, editor, team and type. ParentUID and RootUID hold the Guids of a parent template and a
' root template. CreateDuplicate builds a copy of a template with a new identity.
Imports HumanResourcesEnums

Namespace TaskManagement

    Public Class TaskTemplate
        Property TemplateUID As Guid
        Property ParentUID As Guid
        Property RootUID As Guid
        Property Color As Integer
        Property Id As Integer
        Property IdPrefix As String
        Property Marker As TaskMarkierungen
        Property PlanCosts As Decimal
        Property PlanDurationDays As Decimal
        Property PlanDurationHours As Decimal
        Property Price As Decimal
        Property Priority As TaskPrioritäten
        Property Privacy As PrivatStatus
        Property ProjectSelection As VorlagenProjektauswahl
        Property Stars As Integer
        Property [Step] As Integer
        Property Title As String
        Property Text As String
        Property RtfText As String
        Property HTMLText As String
        Property BusinessUID As Guid
        Property DepartmentUID As Guid
        Property ProjectUID As Guid
        Property ProjectName As String
        Property ProjectShortName As String
        Property ContextUID As Guid?
        Property ContextName As String
        Property ContextShortName As String
        Property ContextIcon() As Byte()
        Property ContextColor As Integer
        Property EditorUID As Guid?
        Property EditorName As String
        Property TeamUID As Guid?
        Property TeamName As String
        Property TypeUID As Guid?
        Property TypeName As String
        Property TypeShortName As String
        Property TypeIcon() As Byte()
        Property TypeColor As Integer

        ''' <summary>
        ''' CreateDuplicate does not carry this over, so a duplicate starts with zero here until it
        ''' is set.
        ''' </summary>
        Property NumberOfActions As Integer

        ''' <summary>
        ''' Copies every other property into a new template and gives it a freshly generated
        ''' TemplateUID, so the copy has its own identity while ParentUID and RootUID still hold the
        ''' original's values. ContextIcon and TypeIcon are arrays, so the copy shares the same
        ''' array objects, and changing bytes in one template's icon also changes the other's.
        ''' </summary>
        Function CreateDuplicate() As TaskTemplate
            Return New TaskTemplate() With {.BusinessUID = Me.BusinessUID, .ContextColor = Me.ContextColor, .ContextIcon = Me.ContextIcon, .ContextName = Me.ContextName, .ContextShortName = Me.ContextShortName, .ContextUID = Me.ContextUID, .DepartmentUID = Me.DepartmentUID, .EditorName = Me.EditorName, .EditorUID = Me.EditorUID, .HTMLText = Me.HTMLText, .Id = Me.Id, .IdPrefix = Me.IdPrefix, .Marker = Me.Marker, .ParentUID = Me.ParentUID, .PlanCosts = Me.PlanCosts, .PlanDurationDays = Me.PlanDurationDays, .PlanDurationHours = Me.PlanDurationHours, .Price = Me.Price, .Priority = Me.Priority, .Privacy = Me.Privacy, .ProjectName = Me.ProjectName, .ProjectSelection = Me.ProjectSelection, .ProjectShortName = Me.ProjectShortName, .ProjectUID = Me.ProjectUID, .RootUID = Me.RootUID, .RtfText = Me.RtfText, .Stars = Me.Stars, .Step = Me.Step, .TeamName = Me.TeamName, .TeamUID = Me.TeamUID, .TemplateUID = Guid.NewGuid(), .Text = Me.Text, .Title = Me.Title, .TypeColor = Me.TypeColor, .TypeIcon = Me.TypeIcon, .TypeName = Me.TypeName, .TypeShortName = Me.TypeShortName, .TypeUID = Me.TypeUID}
        End Function

    End Class

End Namespace
