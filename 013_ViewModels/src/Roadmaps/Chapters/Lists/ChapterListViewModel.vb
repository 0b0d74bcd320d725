' Holds the chapter list a view binds to and keeps a current selection in step with it. Loading
' runs the chapter query inside a task started by Task.Factory.StartNew and wraps the result in a
' new collection. That collection is assigned through the Chapters setter, which raises
' notifications and ChaptersChanged, then selects the first chapter. A busy counter is raised
' around each load.
Imports System.Threading.Tasks
Imports Models.Roadmaps.Chapters
Imports Models.Common.Collections
Imports Models.Processing
Imports ViewModels.Services
Imports ViewModels.ExtensionMethods.Processing
Imports ViewModels.Services.Extensions
Imports ViewModels.ExtensionMethods.AsyncLoading

Namespace Roadmaps.Chapters.Lists
    Public Class ChapterListViewModel
        Inherits ViewModelBase

        Public Sub New(dataComponents As IChaptersDataComponentSystem, Optional services As IServicesFactory = Nothing)
            MyBase.New()
            _dataComponents = Me.ArgumentNull(dataComponents, Nothing, ".ctor")
            ServicesFactory = services

        End Sub

        Private _dataComponents As IChaptersDataComponentSystem


#Region "Chapters"

        Public Event ChaptersChanged(sender As Object, e As EventArgs)
        ''' <summary>
        ''' This serves both as a direct call and as the CollectionChanged handler; whatever
        ''' arguments arrive, the event is raised with this view model as sender and a fresh
        ''' EventArgs.
        ''' </summary>
        Private Sub OnChaptersChanged(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
            RaiseEvent ChaptersChanged(Me, New EventArgs())
        End Sub

        Private _Chapters As New ObservableCollection(Of Models.Roadmaps.Chapters.Chapter)

        Public Property Chapters As ObservableCollection(Of Models.Roadmaps.Chapters.Chapter)
            Get
                Return _Chapters
            End Get
            Set(value As ObservableCollection(Of Models.Roadmaps.Chapters.Chapter))
                If Equals(_Chapters, value) Then Return
                _Chapters = value
                OnPropertyChanged(NameOf(Chapters))
                If _Chapters IsNot Nothing Then
                    ' After this, item additions, removals or a Clear on the assigned collection
                    ' also raise ChaptersChanged.
                    AddHandler _Chapters.CollectionChanged, AddressOf OnChaptersChanged
                End If
                OnChaptersChanged()
                ' This runs after ChaptersChanged, so listeners see the new list before the
                ' selection moves; an empty or null list leaves no chapter selected.
                SelectedChapter = value?.FirstOrDefault()
            End Set
        End Property

        Public Sub Clear()
            Me.Chapters?.Clear()
        End Sub

        Public Event SelectedChapterChanged(sender As Object, Chapter As Models.Roadmaps.Chapters.Chapter)
        Private Sub OnSelectedChapterChanged(Chapter As Models.Roadmaps.Chapters.Chapter)
            RaiseEvent SelectedChapterChanged(Me, Chapter)
        End Sub

        Private _selectedChapter As Models.Roadmaps.Chapters.Chapter
        Public Property [SelectedChapter] As Models.Roadmaps.Chapters.Chapter
            Get
                Return _selectedChapter
            End Get
            Set(value As Models.Roadmaps.Chapters.Chapter)
                If Equals(_selectedChapter, value) Then Return
                _selectedChapter = value
                OnPropertyChanged(NameOf([SelectedChapter]))
                ' IsChapterSelected is computed from the backing field, so its notification must
                ' accompany every selection change.
                OnPropertyChanged(NameOf([IsChapterSelected]))
                OnSelectedChapterChanged(value)
            End Set
        End Property
        Public ReadOnly Property [IsChapterSelected] As Boolean
            Get
                Return _selectedChapter IsNot Nothing
            End Get
        End Property

        Private Function GetChapters() As ObservableCollection(Of Models.Roadmaps.Chapters.Chapter)
            Return New ObservableCollection(Of Models.Roadmaps.Chapters.Chapter)(_dataComponents.Chapters.GetChapters())
        End Function

        Public Async Function LoadChaptersAsync() As Task
            Try
                ' The counter is raised before the load and lowered in Finally, so it returns to
                ' its prior value whether the load succeeds or throws.
                BusyOperations += 1
                Chapters = Await Task.Factory.StartNew(Function() GetChapters())
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingChapter)
            Finally
                BusyOperations -= 1
            End Try

        End Function
        ''' <summary>
        ''' This overload follows the same flow as the one above, but the caller supplies the query
        ''' that produces the chapter list from the data components.
        ''' </summary>
        Public Async Function LoadChaptersAsync(loadingFunc As Func(Of IChaptersDataComponent, IList(Of Models.Roadmaps.Chapters.Chapter))) As Task
            Try
                BusyOperations += 1
                Chapters = Await Task.Factory.StartNew(Function() New ObservableCollection(Of Models.Roadmaps.Chapters.Chapter)(loadingFunc(_dataComponents)))
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingChapter)
            Finally
                BusyOperations -= 1
            End Try
        End Function


#End Region

    End Class

End Namespace
