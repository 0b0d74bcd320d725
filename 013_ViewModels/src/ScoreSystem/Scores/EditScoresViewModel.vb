Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Models.ScoreSystem
Imports ViewModels.Roadmaps
Imports ViewModels.Roadmaps.Lists
Imports ViewModels.Services

Namespace ScoreSystem.Scores
    ''' <summary>
    ''' The scores of the roadmap content item that is selected, one per score type
    ''' (competence area) that the item has been scored in.
    ''' </summary>
    Public Class EditScoresViewModel
        Inherits AutoSaveViewModelBase

        ''' <summary>
        ''' Supplies the score types and the scores of a content item. The queries run on worker
        ''' threads.
        ''' </summary>
        Private ReadOnly _dataComponents As Models.Roadmaps.IRoadmapsDataComponentSystem

        ''' <summary>
        ''' The notifier is not stored, and only its SelectedContentItemChanged event is used.
        ''' </summary>
        Public Sub New(dataComponents As Models.Roadmaps.IRoadmapsDataComponentSystem, selectedContentChanged As INotifySelectedRoadmapContentChanged, Optional services As IServicesFactory = Nothing)
            _dataComponents = ArgumentNull(dataComponents)
            SetServices(services)
            ' Each selection change starts a load of that item's scores.
            AddHandler selectedContentChanged.SelectedContentItemChanged, AddressOf HandleSelectedContentItemChanged
        End Sub

        ''' <summary>
        ''' Independent of the selected item. It is an empty array until LoadDataAsync has run.
        ''' </summary>
        Private _scoreTypes As IList(Of ScoreType) = New ScoreType() {}
        Public ReadOnly Property ScoreTypes As IList(Of ScoreType)
            Get
                Return _scoreTypes
            End Get
        End Property

        ''' <summary>
        ''' Replaced as a whole on each selection and announced through Scores.
        ''' </summary>
        Private _scores As New ObservableCollection(Of ObjectScore)
        Public ReadOnly Property Scores As ObservableCollection(Of ObjectScore)
            Get
                Return _scores
            End Get
        End Property

        ''' <summary>
        ''' Loads the score types, ordered by their sort id and name.
        ''' </summary>
        Public Async Function LoadDataAsync() As Task
            Try
                BusyOperations += 1
                ' The types are sorted by SortId, then by Name, and materialised on the worker
                ' thread.
                _scoreTypes = Await Task.Factory.StartNew(Function() _dataComponents.ScoreTypes.GetScoreTypes().OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).ToList)
                OnPropertyChanged(NameOf(ScoreTypes))
            Catch ex As Exception
                ' On failure, ScoreTypes keeps its previous list.
                HandleException(ex, Function(s) s.ErrorLoadingData)
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Shows the scores of the newly selected goal, chapter, story or task; none without a
        ''' selection.
        ''' </summary>
        Private Async Sub HandleSelectedContentItemChanged(sender As Object, item As ContentItem)
            Try
                BusyOperations += 1
                ' The empty array is what a cleared selection ends up showing.
                Dim loaded As IList(Of ObjectScore) = New ObjectScore() {}
                If item IsNot Nothing Then
                    ' The conversion goes by name: the member name of item.Type must also be a
                    ' member of ObjectScoreLinkTyp. Otherwise Enum.Parse throws, the Catch reports
                    ' it, and Scores keeps the previous item's scores.
                    Dim linkType = CType([Enum].Parse(GetType(ObjectScoreLinkTyp), item.Type.ToString()), ObjectScoreLinkTyp)
                    ' The item's scores are loaded on a worker thread by link type and id.
                    loaded = Await Task.Factory.StartNew(Function() _dataComponents.ObjectScores.GetObjectScores(linkType, item.Id))
                End If
                ' A new collection is created, so the Scores notification is what makes bound
                ' views pick it up.
                _scores = New ObservableCollection(Of ObjectScore)(loaded)
                OnPropertyChanged(NameOf(Scores))
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingData)
            Finally
                BusyOperations -= 1
            End Try
        End Sub
    End Class
End Namespace
