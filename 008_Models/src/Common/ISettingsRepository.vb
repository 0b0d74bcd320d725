Imports Models.Common

Namespace Common
    ''' <summary>
    ''' Both GetSetting overloads take the link type, the link id and the setting type. The second
    ''' adds valueGroup, a string, as a further key. The delete member here is named Remove, not
    ''' Delete as in the sibling repositories.
    ''' </summary>
    Public Interface ISettingsRepository

        ''Neue Einstellung hinzufügen.
        Sub Add(setting As Setting)
        ''Einstellung löschen.
        Sub Remove(setting As Setting)
        ''Einstellung als "geändert" kennzeichnen.
        Sub MarkAsChanged(setting As Setting)

        ''Änderungen in die Datenbank speichern.
        Sub SaveChanges()
        ''Aktuelle Datencache leeren.
        Sub ClearChanges()

        ''Zugriff auf eine Einstellung anhand der verknüpften Entität und des Einstellungstyps
        Function GetSetting(
                    ByVal LinkTyp As HumanResourcesEnums.EinstellungenLinkTypen,
                    ByVal LinkUID As Guid,
                    ByVal Type As HumanResourcesEnums.Einstellungstypen
                    ) As Setting

        ''Zugriff auf eine Einstellung anhand der verknüpften Entität und des Einstellungstyps
        Function GetSetting(
                    ByVal LinkTyp As HumanResourcesEnums.EinstellungenLinkTypen,
                    ByVal LinkUID As Guid,
                    ByVal Type As HumanResourcesEnums.Einstellungstypen,
                    ByVal valueGroup As String
                    ) As Setting

    End Interface

End Namespace
