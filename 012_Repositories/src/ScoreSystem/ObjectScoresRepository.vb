' Queues additions, edits and deletions of object scores in memory and writes them to the
' HumanResources entity context in one pass, either on a context it creates itself or on a
' caller's shared DataComponentContext. Reads lay pending in-memory scores over the stored rows,
' so callers see changes that are not yet saved. It also builds per-object diagram results for a
' score card, placing each score type's weighted value into Size, X or Y and adding the name and
' color of the linked goal, chapter, user story or task.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.ScoreSystem
Imports Repositories.Roadmaps.Goals
Imports Repositories.Roadmaps.Chapters
Imports Repositories.TaskManagement

Namespace ScoreSystem
    <RepositoryComponent>
    Public Class ObjectScoresRepository
        Implements Models.ScoreSystem.IObjectScoresRepository
        Implements IDataComponent

        ''' <summary>
        ''' Each public read or save creates its own context from this factory and disposes it, so
        ''' no context outlives a single call.
        ''' </summary>
        Private _contextFactory As Func(Of HumanResources.Entities)

        Public Sub New(contextFactory As Func(Of HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' _new and _changed hold score instances, and membership follows ObjectScore's own
        ''' equality; _deleted keeps only ids because removal needs nothing but the key.
        ''' </summary>
        Private _new As New HashSet(Of ObjectScore)
        Private _changed As New HashSet(Of ObjectScore)
        Private _deleted As New HashSet(Of Guid)

        Public Sub Add(score As ObjectScore) Implements IObjectScoresRepository.Add
            ' Adding the same score twice is ignored.
            If score Is Nothing OrElse _new.Contains(score) Then Exit Sub
            _new.Add(score)
        End Sub

        Public Sub MarkAsChanged(score As ObjectScore) Implements IObjectScoresRepository.MarkAsChanged
            ' A score that is still pending insert is not tracked as changed, because SaveNew
            ' writes its current values anyway.
            If score Is Nothing OrElse _new.Contains(score) OrElse _changed.Contains(score) Then Exit Sub
            _changed.Add(score)
        End Sub

        Public Sub Delete(score As ObjectScore) Implements IObjectScoresRepository.Delete
            ' Deleting a score that was only pending insert just cancels the insert, and nothing
            ' reaches the database; otherwise its id is queued and any pending update is dropped.
            If score Is Nothing OrElse _new.Remove(score) Then Exit Sub

            _deleted.Add(score.Id)
            _changed.Remove(score)
        End Sub

        Public Sub SaveChanges() Implements IObjectScoresRepository.SaveChanges
            ' ClearChanges runs only after context.SaveChanges returns, so a failed save leaves
            ' the queues intact for a retry.
            Using context = _contextFactory.Invoke
                context.Database.Connection.Open()

                SaveChanges(context)

                context.SaveChanges()

                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' This overload only stages the changes on the shared context; it neither commits the
        ''' context nor clears the queues.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub ClearChanges() Implements IObjectScoresRepository.ClearChanges
            _new.Clear()
            _changed.Clear()
            _deleted.Clear()
        End Sub

        ''' <summary>
        ''' The steps run in order: updates to loaded rows, then removals, then inserts. Empty
        ''' queues skip their database work.
        ''' </summary>
        Private Sub SaveChanges(context As HumanResources.Entities)
            If _changed.Count > 0 Then
                SaveChanged(context)
            End If

            If _deleted.Count > 0 Then
                SaveDeleted(context)
            End If

            If _new.Count > 0 Then
                SaveNew(context)
            End If
        End Sub

        Private Sub SaveNew(context As HumanResources.Entities)
            ' The projection is deferred and is enumerated by AddRange, mapping each pending score
            ' to a new ObjektScores row keyed by the score's Id.
            Dim r = From s In _new Select New ObjektScores With {
                .Faktor = s.Factor,
                .Kommentar = s.Comment,
                .LinkTyp = s.ObjectType,
                .LinkUID = s.ObjectId,
                .Notiz = s.Note,
                .ScoreUID = s.Id,
                .TypUID = s.ScoreTypId,
                .Wert = s.Value
            }
            context.ObjektScoresSet.AddRange(r)
        End Sub

        Private Sub SaveChanged(context As HumanResources.Entities)
            Dim ids = _changed.Select(Function(s) s.Id)
            ' Only rows that exist in the store for the changed ids are loaded, keyed by ScoreUID
            ' for lookup.
            Dim changedDictionary = (From s In context.ObjektScoresSet Where ids.Contains(s.ScoreUID)).ToDictionary(Function(k) k.ScoreUID, Function(v) v)
            Dim changedEntity As ObjektScores = Nothing

            For Each score In _changed
                ' A changed score whose row no longer exists is skipped without error.
                If Not changedDictionary.TryGetValue(score.Id, changedEntity) Then Continue For

                ' These assignments change tracked entities, and the outer context.SaveChanges
                ' turns them into updates; ScoreUID is left as it is.
                With changedEntity
                    .Faktor = score.Factor
                    .Kommentar = score.Comment
                    .LinkTyp = score.ObjectType
                    .LinkUID = score.ObjectId
                    .Notiz = score.Note
                    .TypUID = score.ScoreTypId
                    .Wert = score.Value
                End With
            Next
        End Sub

        Private Sub SaveDeleted(context As HumanResources.Entities)
            ' Ids that have no stored row match nothing and are ignored.
            context.ObjektScoresSet.RemoveRange(From s In context.ObjektScoresSet Where _deleted.Contains(s.ScoreUID))
        End Sub

        Public Function GetObjectScores(linkType As ObjectScoreLinkTyp, linkId As Guid) As IList(Of ObjectScore) Implements IObjectScoresRepository.GetObjectScores
            Using context = _contextFactory.Invoke
                Return GetObjectScores(context, linkType, linkId)
            End Using
        End Function

        Private Function GetObjectScores(context As HumanResources.Entities, linkType As ObjectScoreLinkTyp, linkId As Guid) As IList(Of ObjectScore)
            ' Pending inserts and edits for this object take precedence over their stored
            ' versions.
            Dim localScores = _new.Union(_changed).Where(Function(s) s.ObjectType = linkType AndAlso s.ObjectId = linkId)
            Dim dbScoreIds = localScores.Select(Function(s) s.Id)
            ' Stored rows are excluded when a local pending version exists or when the score is
            ' queued for deletion. For example, with stored A, B and C, A edited locally and B
            ' deleted, the result is the local A plus the stored C.
            Dim dbScores = (From score In context.ObjektScoresSet
                Where Not dbScoreIds.Contains(score.ScoreUID) AndAlso Not _deleted.Contains(score.ScoreUID) AndAlso
                    score.LinkUID = linkId AndAlso score.LinkTyp = linkType
                Select New ObjectScore With {
                    .Comment = score.Kommentar,
                    .Factor = score.Faktor,
                    .Id = score.ScoreUID,
                    .Note = score.Notiz,
                    .ObjectId = linkId,
                    .ObjectType = linkType,
                    .ScoreTypId = score.TypUID,
                    .Value = score.Wert
                }
            ).ToList()

            ' Union also drops duplicates according to ObjectScore equality.
            Return localScores.Union(dbScores).ToList
        End Function

        Public Function GetObjectScoreContentResults(linkType As ObjectScoreLinkTyp, linkIds As IEnumerable(Of Guid), cardId As Guid) As IList(Of ContentScoreResult) Implements IObjectScoresRepository.GetObjectScoreContentResults
            Using context = _contextFactory.Invoke
                Return GetObjectScoreContentResults(context, linkType, linkIds, cardId)
            End Using
        End Function

        Public Function GetObjectScoreContentResults(context As HumanResources.Entities, linkType As ObjectScoreLinkTyp, linkIds As IEnumerable(Of Guid), cardId As Guid) As IList(Of ContentScoreResult)
            ' Loads the card's score types with their diagram role, materialized so the loop below
            ' can search them in memory.
            Dim diagramTypesAssignments = (From scoreTypeAssignment In context.ScoreCardTypenSet
                            Join scoreType In context.ScoretypenSet On scoreTypeAssignment.TypUID Equals scoreType.TypUID
                            Where scoreTypeAssignment.CardUID = cardId
                            Select scoreTypeAssignment.TypUID, ValueType = CType(scoreType.Diagrammwert, ScoreDiagramValueTyp)).ToList

            Dim typeIds = diagramTypesAssignments.Select(Function(s) s.TypUID)

            ' Each score's value is weighted in the query, so Wert 4 with Faktor 0.5 gives 2. Rows
            ' are grouped per linked object, and objects with no score of the card's types produce
            ' no result item.
            Dim contentData = (From objectScore In context.ObjektScoresSet
                Where typeIds.Contains(objectScore.TypUID) AndAlso
                linkIds.Contains(objectScore.LinkUID) AndAlso
                objectScore.LinkTyp = linkType
                Select objectScore.LinkUID,
                               objectScore.TypUID,
                               Value = objectScore.Wert * objectScore.Faktor).GroupBy(Function(s) s.LinkUID).ToList()
            Dim result As New List(Of ContentScoreResult)
            For Each contentGroup In contentData
                Dim item As New ContentScoreResult With {
                    .ObjectId = contentGroup.Key
                }

                For Each resultAssignment In contentGroup
                    ' The typeIds filter means a match is expected; the Nothing check only guards
                    ' the lookup.
                    Dim diagramSettings = diagramTypesAssignments.FirstOrDefault(Function(t) t.TypUID = resultAssignment.TypUID)

                    If diagramSettings Is Nothing Then Continue For

                    ' When several scores of one object share a role, the last one in the group
                    ' wins. Roles other than Size, X and Y are ignored.
                    Select Case diagramSettings.ValueType
                        Case ScoreDiagramValueTyp.Size
                            item.Size = resultAssignment.Value

                        Case ScoreDiagramValueTyp.X
                            item.X = resultAssignment.Value

                        Case ScoreDiagramValueTyp.Y
                            item.Y = resultAssignment.Value
                    End Select


                Next

                result.Add(item)
            Next

            ' Names and colors are filled only for these four link types; for any other type they
            ' stay unset.
            Select Case linkType
                Case ObjectScoreLinkTyp.Ziel
                    Dim goals = GoalsRepository.GetGoalData(context, linkIds)

                    For Each item In result
                        ' An object with no matching data gets a Nothing name and the color -1.
                        Dim goal = goals.FirstOrDefault(Function(s) s.Key = item.ObjectId)
                        item.ObjectName = goal.Value?.Name
                        item.ObjectColor = If(goal.Value?.Color, -1)
                    Next

                Case ObjectScoreLinkTyp.Kapitel
                    Dim chapters = ChaptersRepository.GetChapterData(context, linkIds)

                    For Each item In result
                        Dim chapter = chapters.FirstOrDefault(Function(s) s.Key = item.ObjectId)
                        item.ObjectName = chapter.Value?.Name
                        item.ObjectColor = If(chapter.Value?.Color, -1)
                    Next

                Case ObjectScoreLinkTyp.UserStory
                    Dim userStories = UserStoryRepository.GetUserStoryData(context, linkIds)

                    For Each item In result
                        Dim userStory = userStories.FirstOrDefault(Function(s) s.Key = item.ObjectId)
                        item.ObjectName = userStory.Value?.Name
                        item.ObjectColor = If(userStory.Value?.Color, -1)
                    Next

                Case ObjectScoreLinkTyp.Task
                    ' Task names and colors are read straight from the tasks table, using the
                    ' title as the name.
                    Dim tasks = (From task In context.TasksSet Where linkIds.Contains(task.TaskUID) Select New With {
                            .Id = task.TaskUID,
                            .Name = task.Titel,
                            .Color = task.Farbe
                        }
                    ).ToList

                    For Each item In result
                        Dim task = tasks.FirstOrDefault(Function(s) s.Id = item.ObjectId)
                        item.ObjectName = task?.Name
                        item.ObjectColor = If(task?.Color, -1)
                    Next
            End Select

            Return result
        End Function
    End Class
End Namespace
