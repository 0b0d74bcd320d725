Namespace Settlements
''' <summary>
''' Representiert das Ergebniss einer Zeit.
''' </summary>
Public Class WorktimeResult

    ''' <summary>
    ''' Id der Zeit.
    ''' </summary>
    Public Property TimeId As Guid

    Public Property Day As Date

    ''' <summary>
    ''' Pause in Stunden
    ''' </summary>
    ''' <returns></returns>
    Public Property TimeBreak As Double

    ''' <summary>
    ''' Ende der Arbeitszeit
    ''' </summary>
    ''' <returns></returns>
    Public Property TimeEnd As Date

    ''' <summary>
    ''' Stunden
    ''' </summary>
    ''' <returns></returns>
    Public Property TimeHours As Double

    ''' <summary>
    ''' Start
    ''' </summary>
    ''' <returns></returns>
    Public Property TimeStart As Date

    Public Property Value As Decimal

    Public Property FactoredValue As Decimal
    ''' <summary>
    ''' Datum der Zeit wie es in der Datenbank steht.
    ''' </summary>
    Public Property DatabaseValueChangedAt As Date?


    Public Sub New()
    End Sub


    ''' <summary>
    ''' time must not be Nothing. value and factoredValue come from the caller and are not derived
    ''' from time here.
    ''' </summary>
    Public Sub New(time As Worktime, value As Decimal, factoredValue As Decimal)
        TimeId = time.Id
        ' Only the date part is kept: a shift starting at 08:30 gives Day at midnight of that
        ' date.
        Day = time.WorkStart.Date
        DatabaseValueChangedAt = time.ChangedAt
        TimeBreak = time.Break
        TimeEnd = time.WorkEnd
        TimeHours = time.WorkedHours
        TimeStart = time.WorkStart
        Me.Value = value
        Me.FactoredValue = factoredValue
    End Sub

    Public Sub UpdateFromTime(time As Worktime)
        ' Day takes only the date part of WorkStart. Value and FactoredValue keep their
        ' previous values.
        Day = time.WorkStart.Date
        TimeBreak = time.Break
        TimeEnd = time.WorkEnd
        TimeHours = time.WorkedHours
        TimeId = time.Id
        TimeStart = time.WorkStart
        DatabaseValueChangedAt = time.ChangedAt
    End Sub
End Class
End Namespace
