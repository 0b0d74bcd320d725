' Supplies an ISelectChapterCommand through a single getter for callers that need one.
Namespace Roadmaps.Commands
Public Interface ISelectChapterCommandComponent

    Function GetSelectChapterCommand() As ISelectChapterCommand

End Interface
End Namespace
