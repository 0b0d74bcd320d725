' Declares overlap detection for plan validation sources, returning a list of
' PlanOverlappingResult.
Imports Models.Plans.Validation

Namespace Plans.Commands
Public Interface IGetPlanOverlappingsCommand

    ''' <summary>
    ''' This overload bounds the comparison by a start and end DateTime.
    ''' </summary>
    Function GetOverlappings(
        sourcePlans As IEnumerable(Of IPlanValidationSource),
        intervalStart As DateTime,
        intervalEnd As DateTime) As IList(Of PlanOverlappingResult)

    ''' <summary>
    ''' This overload takes the other plans to compare against directly, kept as a sequence separate
    ''' from the source plans.
    ''' </summary>
    Function GetOverlappings(
        sourcePlans As IEnumerable(Of IPlanValidationSource),
        intervalPlansNotInSource As IEnumerable(Of IPlanValidationSource)) As IList(Of PlanOverlappingResult)

End Interface
End Namespace
