Namespace Roadmaps.Summaries
    Partial Public Class RoadmapSummariesViewModel
        Inherits ViewModels.ViewModelBase

        ''' <summary>
        ''' Source of the roadmap items. Its ContentItemsChanged event is the only trigger that
        ''' recalculates the goal totals.
        ''' </summary>
        Private _roadmapContent As INotifyRoadmapContentChanged

#Region "Performance"
        ''' <summary>
        ''' The same instance is kept for the object's lifetime and refilled in place, so the
        ''' reference returned by GoalSummaries never changes.
        ''' </summary>
        Private _goalSummaries As New SummaryValues
#End Region ' Performance

#Region "Construct"
        Public Sub New(roadmapContentChanged As INotifyRoadmapContentChanged, Optional services As ViewModels.Services.IServicesFactory = Nothing)
            ' The argument is stored before the handler is attached below, because AddHandler
            ' reads the event from this field.
            _roadmapContent = Me.ArgumentNull(roadmapContentChanged, Nothing, ".ctor")
            SetServices(services)
            ' Totals are computed only when the event fires, so until the first change they stay
            ' at zero.
            AddHandler _roadmapContent.ContentItemsChanged, AddressOf HandleRoadmapContentChanged
        End Sub
#End Region ' Construct

#Region "Handle"
        Private Sub HandleRoadmapContentChanged(sender As Object, e As EventArgs)
            LoadSummaries()
        End Sub
#End Region ' Handle

#Region "Performance"
        Public ReadOnly Property GoalSummaries As SummaryValues
            Get
                Return _goalSummaries
            End Get
        End Property
#End Region ' Performance

#Region "Load"
        ''' <summary>
        ''' Rebuilds the totals from scratch: it clears them, then sums only the items typed as
        ''' Goal. For example, two goals with 3 and 5 points on hold give PointsOnHold = 8, and
        ''' items of any other type add nothing.
        ''' </summary>
        Private Sub LoadSummaries()
            _goalSummaries.Clear()
            For Each contentItem In _roadmapContent.ContentItems
                Select Case contentItem.Type
                    Case Lists.ContentTyp.Goal
                        _goalSummaries.Add(contentItem)
                End Select
            Next
        End Sub
#End Region ' Load

    End Class

    ''' <summary>
    ''' Accumulates three point totals across content items. Call Clear before a series of Add calls
    ''' so that earlier sums do not carry over.
    ''' </summary>
    Public Class SummaryValues

#Region "Members"
        Private _PointsOnHold As Integer
        Private _PointsInWork As Integer
        Private _PointsCompleted As Integer
#End Region ' Members
#Region "Performance"
        Public Property PointsOnHold As Integer
            Get
                Return _PointsOnHold
            End Get
            Set(value As Integer)
                _PointsOnHold = value
            End Set
        End Property

        Public Property PointsInWork As Integer
            Get
                Return _PointsInWork
            End Get
            Set(value As Integer)
                _PointsInWork = value
            End Set
        End Property

        Public Property PointsCompleted As Integer
            Get
                Return _PointsCompleted
            End Get
            Set(value As Integer)
                _PointsCompleted = value
            End Set
        End Property
#End Region ' Performance

#Region "Methods"
        Public Sub Clear()
            PointsOnHold = 0
            PointsInWork = 0
            PointsCompleted = 0
        End Sub

        ''' <summary>
        ''' Adds the item's counts to the running totals and does not replace them.
        ''' </summary>
        Public Sub Add(item As Roadmaps.Lists.ContentItem)
            PointsOnHold += item.PointsOnHold
            PointsInWork += item.PointsInWork
            PointsCompleted += item.PointsCompleted
        End Sub
#End Region ' Methods

    End Class
End Namespace
