Imports System.Linq
Imports ExtensionMethods
Imports HumanResourcesEnums
Imports Models.Repositories

Namespace Feeds

    ''' <summary>
    ''' The repository to feed's.
    ''' </summary>
    ''' <remarks>
    ''' This repository is placed to feeds.
    ''' Since this is a seperated. A own interface has been created.
    ''' </remarks>
    Public Interface IFeedsRepository

        ''' <summary>
        '''Erzeugt eine neue Datatabellenzeile zu einem neu angelegten Eintrag.
        ''' </summary>
        ''' <param name="item">The feed to add.</param>
        Sub Add(ByVal item As Feed)

        ''' <summary>
        '''Löscht eine Datatabellenzeile.
        ''' </summary>
        ''' <param name="item">The feed to delete.</param>
        Sub Delete(ByVal item As Feed)

        ''' <summary>
        '''Mark a feed as changed.
        ''' </summary>
        ''' <param name="item">The feed to mark as changed.</param>
        Sub MarkAsChanged(ByVal item As Feed)

        ''' <summary>
        '''Verwirft alle Änderungen.
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        '''Speichert alle Änderungen.
        ''' </summary>
        Sub SaveChanges()


        ''' <summary>
        ''' Liefert den gesuchten Feed.
        ''' </summary>
        ''' <param name="employmentUID">The id of the employment, the feed is assigned for.</param>
        ''' <param name="id">The id of the feed.</param>
        ''' <returns>The searched feed.</returns>
        Function GetFeed(employmentUID As Guid, id As Guid) As Feed

        ''' <summary>
        ''' Liefert alle Feeds für die angegebenen id's.
        ''' </summary>
        ''' <returns>All feeds of the given ids.</returns>
        Function GetFeeds(employmentUID As Guid, ids As IEnumerable(Of Guid)) As IEnumerable(Of Feed)

        ''' <summary>
        ''' Gibt alle übereinstimmenden Feeds einer Anstellung zurück.
        ''' </summary>
        ''' <param name="query">Die Abfrage zum Selektieren.</param>
        ''' <param name="employmentUID">The id of the employment, the feed should be assigned to.</param>
        ''' <returns>Die selektierten Feeds der Anstellung.</returns>
        Function GetItems(employmentUID As Guid, query As IQuery(Of Feed)) As IEnumerable(Of Feed)


        ''' <summary>
        ''' Returns all feeds of a employment in the last given days.
        ''' </summary>
        ''' <param name="employmentUID">The employment to return the feed's from.</param>
        ''' <param name="includeUnreadFeeds">Flag, determines wether the unread feeds should be included.
        ''' <c>True</c> means, that unread feed's will be included. Otherwise <c>False</c>.
        ''' </param>
        ''' <param name="includeFeedsOnHold">Flag, determines wether the on hold feed's should be included.
        ''' <c>True</c> means, that feed's on hold will be included. Otherwise <c>False</c>.
        ''' </param>
        ''' <param name="includeReadFeeds">Flag, determines wether the read feed's should be included.
        ''' <c>True</c> means, that read feed's will be included. Otherwise <c>False</c>.
        ''' </param>
        ''' <param name="startDay">The first day of the feed's, that should be returned.</param>
        ''' <param name="endDay">The last day of the feeds, that should be returned.</param>
        ''' <returns>The feeds that has been found.</returns>
        Function GetEmploymentFeedsOfLastDays(ByVal employmentUID As Guid,
                                              ByVal includeUnreadFeeds As Boolean,
                                              ByVal includeFeedsOnHold As Boolean,
                                              ByVal includeReadFeeds As Boolean,
                                              ByVal startDay As Date,
                                              ByVal endDay As Date) As IEnumerable(Of Feed)


        ''' <summary>
        ''' Gibt ein Conversation zu den angegebenen Anstellungen innerhalb der letzten angegebnen
        ''' Tage zurück.
        ''' </summary>
        ''' <param name="employmentId">The id of the parent employment.</param>
        ''' <param name="conversationPartnerEmploymentId">The id of the other employment.</param>
        ''' <param name="feedsOfLastDays">The count of days to get the feeds of.</param>
        ''' <returns>All feeds of the conversation.</returns>
        Function GetFeedConversation(ByVal employmentId As Guid,
                                     ByVal conversationPartnerEmploymentId As Guid,
                                     ByVal feedsOfLastDays As Integer) As IList(Of Feed)

    End Interface
End Namespace
