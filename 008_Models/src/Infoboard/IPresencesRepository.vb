Imports ExtensionMethods

Namespace Infoboard

    ''' <summary>
    ''' Repository für die Anwesenheiten im Infoboard
    ''' </summary>
    Public Interface IPresencesRepository

        ''' <summary>
        ''' showGone decides whether entries that are gone are included in the presence list.
        ''' </summary>
        Function GetPresences(ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), ByVal showGone As Boolean) As IEnumerable(Of PresenceListEntry)

    End Interface
End Namespace
