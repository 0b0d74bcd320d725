' A named, prioritized validation rule that applies to a plan, its additional information and
' employment only when every one of its components matches.
Imports ExtensionMethods
Imports HumanResourcesEnums

Namespace Plans.Validation
Public Class PlanValidationRule
	
	Public Property Id As Guid
	Public Property Name As String
	Public Property Description As String
	Public Property Priority As Integer
	Public Property Type As ValidationRuleTypes

	Public Property Components As ICollection(Of IPlanRuleComponent) = new List(Of IPlanRuleComponent)()
	
	Public Function AppliesToPlan(plan As IPlanValidationSource, planInfo As IAdditionalPlanInformation, employment As IPlanValidationEmploymentInfo) As Boolean
        ' A rule without components never applies.
        If Components Is Nothing OrElse Components.Count = 0 Then
            Return False
        End If

        Dim applies As Boolean = True
        For Each component As IPlanRuleComponent In Components
            ' AndAlso skips the remaining components' checks once one returns False; with
            ' components False, True, the second is never asked.
            applies = applies AndAlso component.AppliesToPlan(plan, planInfo, employment)
        Next
        Return applies
	End Function
End Class
End Namespace
