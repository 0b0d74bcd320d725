' Four roadmap content kinds, Goal, Chapter, UserStory and Task, with implicit values 0 to 3.
Namespace Roadmaps.Lists
Public Enum ContentTyp
    Goal
    Chapter
    UserStory
    Task
End Enum
End Namespace
