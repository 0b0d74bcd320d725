' Returns ribbon set data as a single string and takes no input.
Namespace Common
    Public Interface IGetRibbonSetDataCommand

        Function GetSettingData() As String

    End Interface
End Namespace
