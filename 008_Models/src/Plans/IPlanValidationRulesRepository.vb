Imports System.Linq.Expressions

Namespace Plans
    ''' <summary>
    ''' Has no change methods; rules are only read through GetValidationRules.
    ''' </summary>
    Public Interface IPlanValidationRulesRepository

        ''' <summary>
        ''' Gets the validation rules from the last snapshot
        ''' </summary>
        Function GetValidationRules() As IList(Of Validation.PlanValidationRule)

    End Interface
End Namespace
