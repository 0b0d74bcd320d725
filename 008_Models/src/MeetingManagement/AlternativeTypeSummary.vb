Namespace MeetingManagement
''' <summary>
''' Transportiert Terminvorschläge mit der aktuellen Summe und Wahl
''' </summary>
Public Class AlternativeTypeSummary
    ''' <summary>
    ''' Alternativer Terminvorschlag
    ''' </summary>
    Public Property AlternativeDay As Date

    ''' <summary>
    ''' Terminwahl des Teilnehmers
    ''' </summary>
    Public Property Voting As HumanResourcesEnums.TerminAlternativeVoting

    ''' <summary>
    ''' Angebotene Stimmen pro Vorschlag
    ''' </summary>
    Public Property Votes As Integer

End Class
End Namespace
