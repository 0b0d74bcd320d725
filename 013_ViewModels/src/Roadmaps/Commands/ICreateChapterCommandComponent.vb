' Supplies an ICreateChapterCommand through a single getter for callers that need one.
Namespace Roadmaps.Commands
Public Interface ICreateChapterCommandComponent

    Function GetCreateChapterCommand() As ICreateChapterCommand

End Interface
End Namespace
