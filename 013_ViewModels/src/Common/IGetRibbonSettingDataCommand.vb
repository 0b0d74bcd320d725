' Returns ribbon setting data as a single string and takes no input.
Namespace Common
    Public Interface IGetRibbonSettingDataCommand

        Function GetSettingData() As String

    End Interface
End Namespace
