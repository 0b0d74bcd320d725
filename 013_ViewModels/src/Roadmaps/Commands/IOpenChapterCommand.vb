' Declares opening a chapter by Guid and returning the Chapter object.
Imports Models.Roadmaps.Chapters

Namespace Roadmaps.Commands
Public Interface IOpenChapterCommand

    Function OpenChapter(ByVal chapterId As Guid) As Chapter

End Interface
End Namespace
