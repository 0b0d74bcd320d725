Namespace Settlements
    ''' <summary>
    ''' Berechnungsgrundwert Leistungserfassung
    ''' </summary>
    Public Class PerformanceResult

        ''' <summary>
        ''' Tag an welchem die Leistungserfassung gebucht wurde
        ''' </summary>
        ''' <returns></returns>
        Public Property Day As Date

        ''' <summary>
        ''' ID der Leistungserfassung
        ''' </summary>
        ''' <returns></returns>
        Public Property PerformanceId As Guid

        ''' <summary>
        ''' Wert der Leistungserfassung
        ''' </summary>
        ''' <returns></returns>
        Public Property Performance As Single
        
        ''' <summary>
        ''' Worktime this performance belongs to. ModelResult searches performances by it in
        ''' GetTimePerformanceResult and HasUsedTimeId.
        ''' </summary>
        Public Property TimeId As Guid

        Public Property Value As Decimal

        Public Property FactoredValue As Decimal

        ''' <summary>
        ''' Farbe des Typtemplates
        ''' </summary>
        ''' <returns></returns>
        Public Property TypeColor As Integer

        ''' <summary>
        ''' Name des Typtemplates
        ''' </summary>
        ''' <returns></returns>
        Public Property TypeName As String

        ''' <summary>
        ''' Copies day, id, value, time and type data from the performance, while value and
        ''' factoredValue come from the caller. Passing Nothing throws NullReferenceException.
        ''' </summary>
        Public Sub New(ByVal performance As WorktimePerformance, value As Decimal, factoredValue As Decimal)
            Me.Day = performance.Day
            Me.FactoredValue = factoredValue
            Me.PerformanceId = performance.Id
            Me.Performance = performance.Value
            Me.TimeId = performance.TimeId
            Me.TypeColor = performance.TypeColor
            Me.TypeName = performance.TypeName
            Me.Value = value
        End Sub

        ''' <summary>
        ''' Leaves every property at its default.
        ''' </summary>
        Public Sub New()

        End Sub
    End Class
End Namespace
