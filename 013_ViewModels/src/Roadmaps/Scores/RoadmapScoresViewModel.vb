Imports HumanResourcesEnums
Imports Models.ScoreSystem
Imports ViewModels.Services

Namespace Roadmaps.Scores
    ''' <summary>
    ''' The roadmap's goals placed by their scores on the selected score card: each goal's result
    ''' gives its position and size, along the axes the card describes.
    ''' </summary>
    Public Class RoadmapScoresViewModel
        Inherits AutoSaveViewModelBase

        ''' <summary>
        ''' Supplies the score cards, a card's axis descriptions and the goals' score results. Every
        ''' call on it runs on a worker thread through Task.Factory.StartNew.
        ''' </summary>
        Private ReadOnly _dataComponents As Models.Roadmaps.IRoadmapsDataComponentSystem
        ''' <summary>
        ''' Supplies the goals whose ids are scored. Its ContentItemsChanged event triggers a reload
        ''' of the results.
        ''' </summary>
        Private ReadOnly _roadmapContent As INotifyRoadmapContentChanged

        Public Sub New(dataComponents As Models.Roadmaps.IRoadmapsDataComponentSystem, roadmapContent As INotifyRoadmapContentChanged, Optional services As IServicesFactory = Nothing)
            _dataComponents = ArgumentNull(dataComponents)
            _roadmapContent = ArgumentNull(roadmapContent)
            SetServices(services)
            ' This is an Async Sub lambda, so the raiser of ContentItemsChanged does not wait for
            ' the reload. Each change reloads the results for whatever card is selected at that
            ' moment.
            AddHandler roadmapContent.ContentItemsChanged, Async Sub(sender, e) Await LoadResultsAsync()
        End Sub

        ''' <summary>
        ''' Starts as an empty array, so bindings see an empty list until LoadDataAsync has run.
        ''' </summary>
        Private _cards As IList(Of ScoreCard) = New ScoreCard() {}
        Public ReadOnly Property Cards As IList(Of ScoreCard)
            Get
                Return _cards
            End Get
        End Property

        Private _selectedCard As ScoreCard
        Public ReadOnly Property SelectedCard As ScoreCard
            Get
                Return _selectedCard
            End Get
        End Property

        ''' <summary>
        ''' The same card selected again still reloads. Nothing clears the results without touching
        ''' the data components.
        ''' </summary>
        Public Async Function SelectCardAsync(card As ScoreCard) As Task
            _selectedCard = card
            OnPropertyChanged(NameOf(SelectedCard))
            Await LoadResultsAsync()
        End Function

        ''' <summary>
        ''' Replaced only when a card and goals exist. When results are cleared, it keeps the last
        ''' loaded descriptions, but its change is still raised.
        ''' </summary>
        Private _axes As ScoreCardAxisDescriptions
        Public ReadOnly Property Axes As ScoreCardAxisDescriptions
            Get
                Return _axes
            End Get
        End Property

        Private _results As IList(Of Models.ContentScoreResult) = New Models.ContentScoreResult() {}
        Public ReadOnly Property Results As IList(Of Models.ContentScoreResult)
            Get
                Return _results
            End Get
        End Property

        ''' <summary>
        ''' Loads the score cards by sort id and name and selects the first.
        ''' </summary>
        Public Async Function LoadDataAsync() As Task
            Try
                BusyOperations += 1
                ' ToList runs on the worker thread, so the query and its sorting happen off the
                ' calling thread and only the finished list is assigned.
                _cards = Await Task.Factory.StartNew(Function() _dataComponents.ScoreCards.GetScoreCards().OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).ToList)
                OnPropertyChanged(NameOf(Cards))
            Catch ex As Exception
                ' On failure, _cards keeps its previous value, which is the empty array on a first
                ' load.
                HandleException(ex, Function(s) s.ErrorLoadingData)
            Finally
                BusyOperations -= 1
            End Try
            ' This runs after the Finally block, so it also runs after a failed load. With no
            ' cards, FirstOrDefault gives Nothing, which selects no card and empties the results.
            Await SelectCardAsync(_cards.FirstOrDefault)
        End Function

        Private Async Function LoadResultsAsync() As Task
            ' A snapshot taken before any await, so the worker lambdas use the card this load
            ' started with even if SelectCardAsync replaces _selectedCard meanwhile.
            Dim card = _selectedCard
            ' Goals may be Nothing and is then treated as empty. The ids are materialised here,
            ' before the lists are handed to a worker thread.
            Dim goalIds = If(_roadmapContent.Goals, Enumerable.Empty(Of Models.Roadmaps.Goals.Goal)).Select(Function(x) x.Id).ToList
            Try
                BusyOperations += 1
                ' Example: a roadmap with 0 goals, or no card selected, gives an empty result list
                ' without any query.
                If card Is Nothing OrElse goalIds.Count = 0 Then
                    _results = New Models.ContentScoreResult() {}
                Else
                    ' The axes are loaded first and the results second, one after the other. Both
                    ' loads use card.Id from the snapshot.
                    _axes = Await Task.Factory.StartNew(Function() _dataComponents.ScoreCards.GetScoreCardAxisDescriptions(card.Id))
                    ' Only goals are scored here, so ObjectScoreLinkTyp.Goal is passed with the
                    ' goals' ids.
                    _results = Await Task.Factory.StartNew(Function() _dataComponents.ObjectScores.GetObjectScoreContentResults(ObjectScoreLinkTyp.Goal, goalIds, card.Id))
                End If
                ' Both notifications are raised in either branch, so the view redraws after
                ' clearing as well as after loading.
                OnPropertyChanged(NameOf(Axes))
                OnPropertyChanged(NameOf(Results))
            Catch ex As Exception
                ' If the second query fails, Axes already holds the new card's descriptions while
                ' Results keeps the previous results.
                HandleException(ex, Function(s) s.ErrorLoadingData)
            Finally
                BusyOperations -= 1
            End Try
        End Function
    End Class
End Namespace
