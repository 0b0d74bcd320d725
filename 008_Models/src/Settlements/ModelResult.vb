Imports HumanResourcesEnums

Namespace Settlements
    ''' <summary>
    ''' Klasse welche das Berechnungsergebnis eines Modells abbildet
    ''' </summary>
    Public Class ModelResult

        ''' <summary>
        ''' All used lists start empty, and the setters replace Nothing with an empty array. So
        ''' these fields are never Nothing and the lookups below need no null check.
        ''' </summary>
        Private _usedAbsences As IList(Of AbsenceResult) = New List(Of AbsenceResult)
        Private _usedBookings As IList(Of BookingResult) = New List(Of BookingResult)
        Private _usedCompensations As IList(Of CompensationResult) = New List(Of CompensationResult)
        Private _usedPerformances As IList(Of PerformanceResult) = New List(Of PerformanceResult)
        Private _usedSettlementSources As IList(Of SettlementSourceResult) = New List(Of SettlementSourceResult)
        Private _usedWageElements As IList(Of WageElementResult) = New List(Of WageElementResult)
        Private _usedWorktimes As IList(Of WorktimeResult) = New List(Of WorktimeResult)

        ''' <summary>
        ''' ID des Abrechnungslaufes
        ''' </summary>
        ''' <returns></returns>
        Public Property BatchId As Guid

        ''' <summary>
        ''' Datum an welchem die Berechnung ausgeführt wurde
        ''' </summary>
        ''' <returns></returns>
        Public Property CalculatedAt As Date

        ''' <summary>
        ''' The last day the result's wage counts for, open (Date.MaxValue) until an end is known;
        ''' NewEndDate holds the days on which that end was moved.
        ''' </summary>
        Public Property WageEnd As Date = Date.MaxValue
        Public Property NewEndDate As IEnumerable(Of Date) = New Date() {}

        ''' <summary>
        ''' Kostenstelle zum Modell (aus Beschäftigung)
        ''' </summary>
        ''' <returns></returns>
        Public Property CostcenterId As Integer

        ''' <summary>
        ''' Kostenträger zum Modell (aus Beschäftigung)
        ''' </summary>
        ''' <returns></returns>
        Public Property CostUnitId As String

        ''' <summary>
        ''' Zugeordneter Faktor
        ''' </summary>
        ''' <returns></returns>
        Public Property Factor As Single

        ''' <summary>
        ''' Aus dem Ergebnis resultierende Summe
        ''' </summary>
        ''' <returns></returns>
        Public Property FactoredValue As Decimal

        Public Property Value As Decimal

        ''' <summary>
        ''' Beschäftigung an welcher die Berechnung ausgeführt wurde
        ''' </summary>
        ''' <returns></returns>
        Public Property EmploymentId As Guid

        ''' <summary>
        ''' Eindeutige ID des Ergebnisses
        ''' </summary>
        ''' <returns></returns>
        Public Property ResultId As Guid

        ''' <summary>
        ''' Grundwerte, welche im Modell verwendet wurden
        ''' </summary>
        ''' <returns></returns>
        Public Property UsedAbsences As IList(Of AbsenceResult)
            Get
                Return _usedAbsences
            End Get
            Set(value As IList(Of AbsenceResult))
                ' Assigning Nothing stores a fixed-size empty array, and Add on it throws
                ' NotSupportedException, unlike on the initial List. Any other list is kept by
                ' reference, so later changes by the caller show here.
                _usedAbsences = If(value, New AbsenceResult() {})
            End Set
        End Property

        ''' <summary>
        ''' Grundwerte, welche im Modell verwendet wurden
        ''' </summary>
        ''' <returns></returns>
        Public Property UsedBookings As IList(Of BookingResult)
            Get
                Return _usedBookings
            End Get
            Set(value As IList(Of BookingResult))
                ' Same Nothing handling as UsedAbsences.
                _usedBookings = If(value, New BookingResult() {})
            End Set
        End Property

        ''' <summary>
        ''' Grundwerte, welche im Modell verwendet wurden
        ''' </summary>
        ''' <returns></returns>
        Public Property UsedCompensations As IList(Of CompensationResult)
            Get
                Return _usedCompensations
            End Get
            Set(value As IList(Of CompensationResult))
                _usedCompensations = If(value, New CompensationResult() {})
            End Set
        End Property

        ''' <summary>
        ''' Grundwerte, welche im Modell verwendet wurden
        ''' </summary>
        ''' <returns></returns>
        Public Property UsedPerformances As IList(Of PerformanceResult)
            Get
                Return _usedPerformances
            End Get
            Set(value As IList(Of PerformanceResult))
                _usedPerformances = If(value, New PerformanceResult() {})
            End Set
        End Property

        ''' <summary>
        ''' Linear search that returns the first performance with this id, or Nothing when none
        ''' matches. A Nothing element in the list throws NullReferenceException.
        ''' </summary>
        Public Function GetPerformanceResult(performanceId As Guid) As PerformanceResult
            Dim result As PerformanceResult = Nothing
            For i As Integer = 0 To _usedPerformances.Count - 1
                If _usedPerformances(i).PerformanceId = performanceId Then
                    result = _usedPerformances(i)
                    Exit For
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' If several performances carry this TimeId, only the first in list order is returned.
        ''' Returns Nothing when none matches.
        ''' </summary>
        Public Function GetTimePerformanceResult(timeId As Guid) As PerformanceResult
            Dim result As PerformanceResult = Nothing
            For i As Integer = 0 To _usedPerformances.Count - 1
                If _usedPerformances(i).TimeId = timeId Then
                    result = _usedPerformances(i)
                    Exit For
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Grundwerte, welche im Modell verwendet wurden
        ''' </summary>
        ''' <returns></returns>
        Public Property UsedWageElements As IList(Of WageElementResult)
            Get
                Return _usedWageElements
            End Get
            Set(value As IList(Of WageElementResult))
                _usedWageElements = If(value, New WageElementResult() {})
            End Set
        End Property

        ''' <summary>
        ''' Abrechnungsmodell
        ''' </summary>
        ''' <returns></returns>
        Public Property ModelId As Guid

        ''' <summary>
        ''' Angabe der Device-Farbe
        ''' </summary>
        ''' <returns></returns>
        Public Property ModelColor As Integer

        ''' <summary>
        ''' Angabe der Abhängigkeit zu weiteren Modellen
        ''' </summary>
        ''' <returns></returns>
        Public Property ModelDependencyPriority As Integer

        ''' <summary>
        ''' Beschreibung des Modells
        ''' </summary>
        ''' <returns></returns>
        Public Property ModelName As String

        ''' <summary>
        ''' Klartextname des Modells
        ''' </summary>
        ''' <returns></returns>
        Public Property ModelShortName As String

        ''' <summary>
        ''' Datenquelle auf welcher das Modell arbeitet
        ''' </summary>
        ''' <returns></returns>
        Public Property ModelSourceType As AbrechnungsmodellDatenquellen

        ''' <summary>
        ''' Angabe der Abhängigkeit zu weiteren Modellen
        ''' </summary>
        ''' <returns></returns>
        Public Property ModelSortId As Integer

        ''' <summary>
        ''' Summentyp
        ''' </summary>
        ''' <returns></returns>
        Public Property ModelSummaryType As AbrechnungsmodellWerteTypen

        ''' <summary>
        ''' Identifier der Standardzuschlagsgruppe des Modells.
        ''' </summary>
        ''' <returns></returns>
        Public Property ModelSurchargeGroupId As Guid?

        ''' <summary>
        ''' Zugeordnete Lohnart
        ''' </summary>
        ''' <returns></returns>
        Public Property ModelWageTypeKey As Integer

        ''' <summary>
        ''' Name der Lohnart
        ''' </summary>
        ''' <returns></returns>
        Public Property ModelWageTypeName As String

        ''' <summary>
        ''' Grundwerte, welche im Modell verwendet wurden
        ''' </summary>
        ''' <returns></returns>
        Public Property UsedSettlementSources As IList(Of SettlementSourceResult)
            Get
                Return _usedSettlementSources
            End Get
            Set(value As IList(Of SettlementSourceResult))
                _usedSettlementSources = If(value, New SettlementSourceResult() {})
            End Set
        End Property

        ''' <summary>
        ''' Grundwerte, welche im Modell verwendet wurden
        ''' </summary>
        ''' <returns></returns>
        Public Property UsedWorktimes As IList(Of WorktimeResult)
            Get
                Return _usedWorktimes
            End Get
            Set(value As IList(Of WorktimeResult))
                _usedWorktimes = If(value, New WorktimeResult() {})
            End Set
        End Property

        ''' <summary>
        ''' Matches on TimeId and returns the first match in list order, or Nothing when none
        ''' matches.
        ''' </summary>
        Public Function GetWorktimeResult(worktimeId As Guid) As WorktimeResult
            Dim result As WorktimeResult = Nothing
            For i As Integer = 0 To _usedWorktimes.Count - 1
                If _usedWorktimes(i).TimeId = worktimeId Then
                    result = _usedWorktimes(i)
                    Exit For
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' True when the id is the TimeId of any used worktime or used performance. The other used
        ''' lists, such as bookings or absences, are not searched.
        ''' </summary>
        Public Function HasUsedTimeId(worktimeId As Guid) As Boolean
            Dim result = False
            ' One pass runs up to the end of the longer list. Example: 3 worktimes and 5
            ' performances give i = 0 to 4. With both lists empty the bound is -1, the loop does
            ' not run, and the result is False.
            For i As Integer = 0 To Math.Max(_usedWorktimes.Count - 1, _usedPerformances.Count - 1)
                ' The index checks skip the shorter list once it is exhausted, and AndAlso keeps
                ' the index from being used out of range.
                If (i < _usedWorktimes.Count AndAlso _usedWorktimes(i).TimeId = worktimeId) OrElse
                    (i < _usedPerformances.Count AndAlso _usedPerformances(i).TimeId = worktimeId) Then
                    result = True
                    Exit For
                End If
            Next
            Return result
        End Function
    End Class
End Namespace
