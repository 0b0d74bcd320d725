' Collects plan validation outcomes: rule, contract and overlap results, each in a dictionary
' keyed by Guid, plus a sequence of usability violation Guids.
Imports Models.Plans.Validation

Namespace Plans.Validation
''' <summary>
''' As a Structure it is copied by value, but its fields are references, so every copy shares the
''' same dictionaries and sequence.
''' </summary>
Public Structure ValidationsResult
    Public RuleViolations As Dictionary(Of Guid, PlanValidationRule)
    Public ContractViolations As Dictionary(Of Guid, ContractViolationTypes)
    Public Overlappings As Dictionary(Of Guid, PlanOverlappingResult)
    Public UsabilityViolations As IEnumerable(Of Guid)
End Structure
End Namespace
