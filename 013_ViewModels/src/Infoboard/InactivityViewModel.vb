Imports ViewModels.Services
Imports ViewModels.Services.InactivityIndicator

Namespace Infoboard
''' <summary>
''' Watches the inactivity indicator the program hands in and raises InactivityThresholdReached
''' once the idle seconds reach the threshold. Without an indicator nothing is tracked.
''' </summary>
Public Class InactivityViewModel

    ''' <summary>
    ''' May be Nothing; every use goes through ?. or an IsNot Nothing check.
    ''' </summary>
    Private ReadOnly _indicator As IInactivityIndicator
    Private ReadOnly _thresholdSeconds As Integer
    ''' <summary>
    ''' Ticks are ignored unless this is True, so ticks that arrive after StopInactivityTracking
    ''' raise nothing.
    ''' </summary>
    Private _isTracking As Boolean

    Public Event InactivityThresholdReached()

    Public Sub New(indicator As IInactivityIndicator, thresholdSeconds As Integer)
        _indicator = indicator
        _thresholdSeconds = thresholdSeconds
        ' Subscribed once here; CleanUp removes the handler.
        If _indicator IsNot Nothing Then AddHandler _indicator.InactivityTick, AddressOf Indicator_InactivityTick
    End Sub

    Public Sub StartInactivityTracking()
        _isTracking = True
        _indicator?.Start()
    End Sub

    Public Sub StopInactivityTracking()
        _isTracking = False
        _indicator?.Stop()
    End Sub

    ''' <summary>
    ''' Stops the indicator and unsubscribes, so the indicator no longer calls into this instance.
    ''' </summary>
    Public Sub CleanUp()
        StopInactivityTracking()
        If _indicator IsNot Nothing Then RemoveHandler _indicator.InactivityTick, AddressOf Indicator_InactivityTick
    End Sub

    Private Sub Indicator_InactivityTick(sender As Object, e As InactivityEventArgs)
        ' With a threshold of 60, the event is raised on every tick reporting 60 or more idle
        ' seconds, not just once.
        If _isTracking AndAlso e IsNot Nothing AndAlso e.ElapsedIdleSeconds >= _thresholdSeconds Then
            RaiseEvent InactivityThresholdReached()
        End If
    End Sub

End Class
End Namespace
