Imports Models.Plans

Namespace Plans.Commands
Public Interface ICreatePlansCommand

    ''' <summary>
    ''' Creates plans by the given preset
    ''' </summary>
    ''' <returns>Returns a list of created supply ids</returns>
    Function CreateDemand(presets As PlanPresets) As IList(Of Guid)

    ''' <summary>
    ''' The preselected business is nullable. Unlike CreateDemand, this returns Plan objects rather
    ''' than ids.
    ''' </summary>
    Function CreateFromTemplates(presets As PlanDayTemplatePresets, preselectedBusinessId As Guid?) As IList(Of Plan)

End Interface
End Namespace
