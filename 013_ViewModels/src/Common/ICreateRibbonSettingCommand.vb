' Creates a ribbon setting from RibbonSettingPresets and reports the outcome as a Boolean.
Imports Models.Common

Namespace Common
    Public Interface ICreateRibbonSettingCommand

        Function CreateSetting(presets As RibbonSettingPresets) As Boolean

    End Interface
End Namespace
