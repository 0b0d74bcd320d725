' Exposes the types editing command; the cashbook factory returns the same type.
Imports HumanResourcesEnums

Namespace Common
    Public Interface IEditTypesCommandComponent

        Function GetEditTypesCommand() As IEditTypesCommand
    End Interface
End Namespace
