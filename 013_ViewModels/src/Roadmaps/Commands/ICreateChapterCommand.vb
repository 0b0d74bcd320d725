' Declares creating a Chapter from an optional CreateChapterPreset, which defaults to Nothing.
Imports Models.Roadmaps.Chapters

Namespace Roadmaps.Commands
Public Interface ICreateChapterCommand

    Function CreateChapter(Optional ByVal preset As ViewModels.Roadmaps.Chapters.CreateChapterPreset = Nothing) As Chapter

End Interface
End Namespace
