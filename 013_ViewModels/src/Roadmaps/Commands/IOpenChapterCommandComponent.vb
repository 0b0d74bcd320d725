' Provides an IOpenChapterCommand through one getter for callers that need one.
Namespace Roadmaps.Commands
Public Interface IOpenChapterCommandComponent

    Function GetOpenChapterCommand() As IOpenChapterCommand

End Interface
End Namespace
