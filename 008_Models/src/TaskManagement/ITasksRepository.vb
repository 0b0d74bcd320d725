Imports HumanResourcesEnums
Imports Models.TaskManagement.Search

Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf Tasks
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITasksRepository

        ''' <summary>
        ''' Fügt einen Task zum Repository hinzu
        ''' </summary>
        ''' <param name="task">Task</param>
        Sub Add(ByVal task As TaskData)

        ''' <summary>
        ''' Markiert einen Task als gelöscht
        ''' </summary>
        ''' <param name="task">Task</param>
        Sub Delete(ByVal task As TaskData)

        ''' <summary>
        ''' Aktualisiert ein LocalTask Entitätsobjekt mit
        ''' Änderungen im Repository.
        ''' </summary>
        ''' <param name="task">Task</param>
        Sub MarkAsChanged(ByVal task As TaskData)

        ''' <summary>
        ''' Löscht die Verfolgung von Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert die Änderungen
        ''' </summary>
        ''' <remarks></remarks>
        Sub SaveChanges()

        ''' <summary>
        ''' Liefert einen bestimmten Task
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTask(ByVal id As Guid) As TaskData

        ''' <summary>
        ''' Liefert eine Liste von Tasks
        ''' </summary>
        ''' <param name="ids"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTasks(ByVal ids As IEnumerable(Of Guid)) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert die Tasks, die einem Kundenkontakt zugewiesen sind
        ''' </summary>
        ''' <param name="contactId">Kundenkontakt</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetCustomerContactTasks(ByVal contactId As Guid) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert die Tasks, die einem Event zugewiesen sind
        ''' </summary>
        ''' <param name="eventId">Event</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEventTasks(ByVal eventId As Guid) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert alle einer Anstellung zugewiesenen Tasks
        ''' </summary>
        ''' <param name="employmentId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEmploymentTasks(ByVal employmentId As Guid) As IList(Of TaskData)


        ''' <summary>
        ''' Liefert alle Tasks eines Kundenprojekts
        ''' </summary>
        ''' <param name="projectId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetCustomerProjectTasks(ByVal projectId As Guid) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert die Tasks eines Performance-Reports
        ''' </summary>
        ''' <param name="employmentId">Id der Anstellung</param>
        ''' <param name="doneStartDay">Start-Datum</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetObservedTasks(ByVal employmentId As Guid, ByVal doneStartDay As Date) As IList(Of TaskData)


        ''' <summary>
        ''' Liefert die Tasks, die einer Reservation direkt zugeordnet sind
        ''' </summary>
        ''' <param name="reservationId">Id der Reservation</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetRoomReservationTasks(ByVal reservationId As Guid) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert die Tasks und Sub-Tasks an einem bestimmten Tag (= Days von Actions, DoneDays....)
        ''' </summary>
        ''' <param name="employmentId">Anstellung, deren Tasks angezeigt werden sollen</param>
        ''' <param name="intervalStart">Tag, für den die Tasks angezeigt werden sollen</param>
        ''' <param name="includeCreated">flag, ob auch die erzeugten Jobs gesucht werden sollen</param>
        ''' <param name="intervalEnd">Ende des Suchintervalls</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetMyDayTasks(ByVal employmentId As Guid, ByVal intervalStart As Date, ByVal intervalEnd As Date, ByVal includeCreated As Boolean, Optional ByVal smartview As SmartView = Nothing) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert alle Childs (Actions, Reports...) zu einem bestimmten Task
        ''' </summary>
        ''' <param name="taskId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetChildTasks(ByVal taskId As Guid) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert alle Childs (Actions, Reports...) eines Root-Tasks
        ''' </summary>
        ''' <param name="rootId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTasksForRoot(ByVal rootId As Guid) As IList(Of TaskData)


        ''' <summary>
        ''' Alle Tasks in den angegebenen Metaphern verweilen         ''' </summary>
        ''' <param name="projects">NUR Kundenprojekte!</param>
        ''' <param name="contexts"></param>
        ''' <param name="states"></param>
        ''' <param name="tags"></param>
        ''' <param name="stars"></param>
        ''' <param name="priorities"></param>
        ''' <param name="sprints"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTasks(ByVal projects As IEnumerable(Of Guid), ByVal contexts As IEnumerable(Of Guid), ByVal states As IEnumerable(Of Guid), ByVal tags As IEnumerable(Of Guid), ByVal stars As IEnumerable(Of Integer), ByVal priorities As IEnumerable(Of TaskPrioritäten), sprints As IEnumerable(Of Guid)) As IList(Of TaskData)
        ''' <summary>
        ''' Liefert alle Tasks eines SmartViews
        ''' </summary>
        ''' <param name="view"></param>
        ''' <param name="userEmploymentId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTasks(ByVal view As SmartView, ByVal userEmploymentId As Guid) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert alle Tasks, die den angegebenen Such-Begriff enthalten
        ''' </summary>
        ''' <param name="searchText"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function SearchTasks(ByVal searchText As String) As IList(Of TaskData)

        ''' <summary>
        ''' Sucht die Tasks mit den angegebenen Parametern
        ''' </summary>
        ''' <param name="params">Such-Informationen</param>
        ''' <returns>Liste der gefundenen Objekte. Ggf. leere Liste</returns>
        ''' <remarks></remarks>
        Function SearchTasks(ByVal params As SearchTaskParameters) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert alle Tasks, die einem bestimmten Termin zugewiesen sind
        ''' </summary>
        ''' <param name="meetingId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetMeetingTasks(ByVal meetingId As Guid) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert alle neuen Tasks eines Mitarbeiters. Weitere Inbox-Actions: Followup und Initversion
        ''' </summary>
        ''' <param name="employmentUID">Ressource-Id, für welche die Tasks gesucht werden.</param>
        ''' <param name="kinds">Liste der gewünschten Kinds (=Tasktypen)</param>
        ''' <returns>Liste mit Base-Task</returns>
        ''' <remarks>Achtung: Nicht verwechseln mit TargetEmployment. Beispiel: Aufgabe wurde im auftrag von C erfasst. Empfänger ist aber B. Dann ist TargetEmployment C, Employmenuid = B!</remarks>
        Function GetNewTasks(ByVal employmentUID As Guid, Optional ByVal kinds As IEnumerable(Of TaskArten) = Nothing) As IEnumerable(Of TaskData)

        ''' <summary>
        ''' Initialisiert einen neuen Task mit den notwendigen Informationen
        ''' </summary>
        ''' <param name="task"></param>
        ''' <remarks></remarks>
        Sub SetNewTaskInformation(ByVal task As TaskData)

        ''' <summary>
        ''' Erzeugt einen Datenbank-Task für das angegebene ListTask-Objekt
        ''' </summary>
        ''' <param name="listTask">List-Task, der als Vorlage dient</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function CreateTaskFromListTask(ByVal listTask As ListTask) As TaskData

        ''' <summary>
        ''' Erzeugt für jedes Listobjekt einen Datenbank-Task. Dabei wird jeweils nur auf ein ListTask-Objekt zugegriffen.
        ''' </summary>
        ''' <param name="listTasks"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function CreateTasksFromListTasks(ByVal listTasks As IEnumerable(Of ListTask)) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert die Tasks einer User-Story. Ohne SubTasks
        ''' </summary>
        ''' <param name="storyId">ID der gesuchten Story</param>
        ''' <param name="exclude">Liste von Task-Ids, die bereits gelesen wurden</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetUserStoryTasks(ByVal storyId As Guid, Optional ByVal exclude As IEnumerable(Of Guid) = Nothing) As IList(Of TaskData)

        ''' <summary>
        ''' Liefert alle Tasks, die direkt Buckets, Goals oder UserStories des angegebenen Roadmaps zugeordnet sind. Ohne Chapter
        ''' </summary>
        ''' <param name="roadmapId">ID des Roadmaps</param>
        ''' <param name="goalIds">Liste der Ids aller GOals des Roadmaps, für die alle Tasks geliefert werden sollen</param>
        ''' <param name="chapterIds">Liste der Ids aller Chapters aller Goals des Roadmaps</param>
        ''' <param name="storyIds">Liste der Ids aller User-Stories des Roadmaps</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetRoadmapContentTasks(ByVal roadmapId As Guid, ByVal goalIds As IEnumerable(Of Guid), ByVal chapterIds As IEnumerable(Of Guid), ByVal storyIds As IEnumerable(Of Guid)) As IList(Of TaskData)

    End Interface

End Namespace
