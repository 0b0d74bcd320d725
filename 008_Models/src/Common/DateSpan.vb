' Holds a start and an end instant and tests single instants or other ranges against them. The
' range checks test for overlap and treat both ends as open, while the single-instant check
' includes both ends.
Namespace Common
<Serializable()> Public Class DateSpan

    Private _Start As DateTime
    Property Start() As DateTime
        Get
            Return _Start
        End Get
        Set(value As DateTime)
            _Start = value
        End Set
    End Property

    Private _End As DateTime
    Property [End]() As DateTime
        Get
            Return _End
        End Get
        Set(value As DateTime)
            _End = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal start As DateTime, ByVal [end] As DateTime)
        Me.Start = start
        Me.End = [end]
    End Sub

    Public Function Contains(interval As DateSpan) As Boolean
        If interval Is Nothing Then
            Return False
        End If
        ' AndAlso binds before OrElse, so this rejects only an interval lying wholly at or before
        ' Start, or wholly at or after End. For a span of 10:00–12:00, the interval 12:00–13:00 is
        ' rejected but 09:00–10:30 passes.
        If (interval.Start <= Me.Start AndAlso interval.End <= Me.Start OrElse interval.Start >= Me.End AndAlso interval.End >= Me.End) Then
            Return False
        End If
        Return True
    End Function

    Public Function Contains(intervalFrom As DateTime, intervalUntil As DateTime) As Boolean
        ' Same overlap rule as the DateSpan overload, taking the two bounds directly.
        If (intervalFrom <= Me.Start AndAlso intervalUntil <= Me.Start OrElse intervalFrom >= Me.End AndAlso intervalUntil >= Me.End) Then
            Return False
        End If
        Return True
    End Function

    Public Function Contains(day As DateTime) As Boolean
        ' Both bounds are inclusive, so Start and End themselves count as contained.
        Return (Me.Start <= day AndAlso Me.End >= day)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other As DateSpan = TryCast(obj, DateSpan)
        If other Is Nothing Then
            Return Object.Equals(obj, Me)
        End If
        Return (other.Start = Me.Start AndAlso other.End = Me.End)
    End Function

End Class
End Namespace
