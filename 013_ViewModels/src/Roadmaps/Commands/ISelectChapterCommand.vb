' Declares a parameterless selection that returns a Chapter.
Imports Models.Roadmaps.Chapters

Namespace Roadmaps.Commands
Public Interface ISelectChapterCommand

    Function SelectChapter() As Chapter

End Interface
End Namespace
