' Declares chapter storage staged with Add, MarkAsChanged and Delete, reading a chapter by id, all
' chapters, or the chapters of one goal or several goals.
Namespace Roadmaps.Chapters
    Public Interface IChaptersDataComponent
        ReadOnly Property Chapters As IChapterRepository
    End Interface

    Public Interface IChapterRepository
        Inherits IRepository

        Sub Add(chapter As Chapter)
        Sub MarkAsChanged(chapter As Chapter)
        Sub Delete(chapter As Chapter)

        Function GetChapter(id As Guid) As Chapter
        Function GetChapters() As IList(Of Chapter)
        Function GetGoalsChapters(goalIds As IEnumerable(Of Guid)) As IList(Of Chapter)
        Function GetGoalChapters(goalId As Guid) As IList(Of Chapter)
    End Interface
End Namespace
