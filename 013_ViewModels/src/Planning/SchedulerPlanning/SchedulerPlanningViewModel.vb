' Holds the display options for a scheduler planning view and reports each change in two ways:
' through OnPropertyChanged for bindings, and through the OptionsChanged event, whose arguments
' tell listeners whether to reload the schedule or only redraw its visuals. Each option setter
' compares the new value with the stored one first, so assigning the same value raises nothing.
' Grouping by workplaces asks for a reload, while the two time-display flags ask for a visual
' refresh.
Imports ExtensionMethods
Imports System.Runtime.CompilerServices
Namespace Planning.SchedulerPlanning
Public Class SchedulerPlanningViewModel
    Inherits ViewModelBase

#Region "OptionEvents"
    ''' <summary>
    ''' Immutable: all three values are set in the constructor and exposed read-only.
    ''' </summary>
    Public Class OptionChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Initialize the EventArgs
        ''' </summary>
        ''' <param name="optionName"></param>
        Public Sub New(optionName As String, reload As Boolean, refreshVisuals As Boolean)
            _OptionName = optionName
            _Reload = reload
            _RefreshVisuals = refreshVisuals
        End Sub

        Private _OptionName As String
        ''' <summary>
        ''' The name of the Option that has been changed
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property OptionName As String
            Get
                Return _OptionName
            End Get
        End Property

        Private _Reload As Boolean
        ''' <summary>
        ''' Set to true if the schedule needs to be reloaded
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Reload As Boolean
            Get
                Return _Reload
            End Get
        End Property

        Private _RefreshVisuals As Boolean
        ''' <summary>
        ''' Set to true if the visuals need to be reloaded
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property RefreshVisuals As Boolean
            Get
                Return _RefreshVisuals
            End Get
        End Property

    End Class
#End Region

    Public Event OptionsChanged(sender As Object, e As OptionChangedEventArgs)
    ''' <summary>
    ''' When optionName is omitted, CallerMemberName fills in the calling member's name. Reload and
    ''' refreshVisuals default to False, so a bare call signals neither.
    ''' </summary>
    Private Sub OnOptionsChanged(<CallerMemberName> Optional optionName As String = Nothing, Optional reload As Boolean = False, Optional refreshVisuals As Boolean = False)
        RaiseEvent OptionsChanged(Me, New OptionChangedEventArgs(optionName, reload, refreshVisuals))
    End Sub


#Region "Options"
    Private _groupByWorkplaces As Boolean
    Public Property GroupByWorkplaces As Boolean
        Get
            Return _groupByWorkplaces
        End Get
        Set
            ' Without this guard, assigning the current value again would raise both notifications
            ' and trigger a needless schedule reload.
            If _groupByWorkplaces <> Value Then
                _groupByWorkplaces = Value
                OnPropertyChanged("GroupByWorkplaces")
                OnOptionsChanged("GroupByWorkplaces", True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both time flags start True, so the times show until a caller turns them off.
    ''' </summary>
    Private _showFromTime As Boolean = True
    Public Property ShowFromTime As Boolean
        Get
            Return _showFromTime
        End Get
        Set
            If _showFromTime <> Value Then
                _showFromTime = Value
                OnPropertyChanged("ShowFromTime")
                ' Passes reload False and refreshVisuals True, so listeners redraw the visuals
                ' without reloading the schedule.
                OnOptionsChanged("ShowFromTime", False, True)
            End If
        End Set
    End Property

    Private _showUntilTime As Boolean = True
    Public Property ShowUntilTime As Boolean
        Get
            Return _showUntilTime
        End Get
        Set
            If _showUntilTime <> Value Then
                _showUntilTime = Value
                OnPropertyChanged("ShowUntilTime")
                OnOptionsChanged("ShowUntilTime", False, True)
            End If
        End Set
    End Property
#End Region

End Class
End Namespace
