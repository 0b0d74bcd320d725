' Edits the ribbon setting with the given id and returns a Boolean outcome.
Namespace Common
    Public Interface IEditRibbonSettingsCommand

        Function EditSettings(settingId As Guid) As Boolean

    End Interface
End Namespace
