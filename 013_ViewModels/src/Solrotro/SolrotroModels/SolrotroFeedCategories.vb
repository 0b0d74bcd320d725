' Enumerates feed categories: single and team conversations, projects, events and meetings.
Namespace Solrotro.SolrotroModels
Public Enum SolrotroFeedCategories
    SingleConversation
    TeamConversation
    Projects
    Events
    Meetings
End Enum
End Namespace
