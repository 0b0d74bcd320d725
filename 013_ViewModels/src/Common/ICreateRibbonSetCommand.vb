' Creates a ribbon set from RibbonSetPresets and reports the outcome as a Boolean.
Imports Models.Common

Namespace Common
    Public Interface ICreateRibbonSetCommand

        Function CreateSetting(presets As RibbonSetPresets) As Boolean

    End Interface
End Namespace
