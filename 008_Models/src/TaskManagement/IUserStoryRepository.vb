Imports Models.Repositories

Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf eine User-Story
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IUserStoryRepository
        Inherits IRepository

        ''' <summary>
        ''' Fügt eine neue User-Story zum Repository hinzu
        ''' </summary>
        ''' <param name="story"></param>
        ''' <remarks></remarks>
        Sub Add(ByVal story As UserStory)

        ''' <summary>
        ''' Aktualisiert das Tracken von Änderungen
        ''' </summary>
        ''' <param name="story"></param>
        ''' <remarks></remarks>
        Sub MarkAsChanged(ByVal story As UserStory)
        ''' <summary>
        ''' Löscht eine User-Story aus dem Repository
        ''' </summary>
        ''' <param name="story"></param>
        ''' <remarks></remarks>
        Sub Delete(ByVal story As UserStory)

        ''' <summary>
        ''' Liefert eine User-Story
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetUserStory(ByVal id As Guid) As UserStory

        ''' <summary>
        ''' Liefert alle Stories die an diejenigen Knoten gehängt sind, die einem bestimmten Roadmap zugeordnet sind (alle Level)
        ''' </summary>
        ''' <param name="roadmapId"></param>
        ''' <param name="goalIds"></param>
        ''' <param name="chapterIds"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetRoadmapUserStories(ByVal roadmapId As Guid, ByVal goalIds As IEnumerable(Of Guid), ByVal chapterIds As IEnumerable(Of Guid)) As IList(Of UserStory)

        ''' <summary>
        ''' Liefert alle User-Stories
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetUserStories() As IList(Of UserStory)

    End Interface

End Namespace
