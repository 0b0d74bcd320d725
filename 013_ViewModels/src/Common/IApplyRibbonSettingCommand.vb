Imports Models.Common

Namespace Common
    ''' <summary>
    ''' Counterpart of IApplyRibbonSetCommand for a single RibbonSetting.
    ''' </summary>
    Public Interface IApplyRibbonSettingCommand

        ''' <summary>
        ''' Anwenden der Einstellung im Programm
        ''' </summary>
        ''' <param name="setting">Die anzuwendende Einstellung</param>
        ''' <remarks>23.08.2019</remarks>
        Sub ApplySetting(ByVal setting As RibbonSetting)

    End Interface
End Namespace
