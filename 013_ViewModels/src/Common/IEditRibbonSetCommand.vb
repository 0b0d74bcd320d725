' Edits the ribbon set with the given id and returns a Boolean outcome.
Namespace Common
    Public Interface IEditRibbonSetCommand

        Function EditSettings(settingId As Guid) As Boolean

    End Interface
End Namespace
