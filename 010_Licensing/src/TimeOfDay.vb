''' <summary>
''' Holds a clock time as an hour and a minute and converts it to and from DateTime, nullable Date,
''' TimeSpan and text. Equality compares both fields, and the &lt; and &gt; operators order by hour,
''' then minute. CompareTo is built on those operators, so sorting and the comparison interfaces
''' agree. The properties accept any integer; only ToString rejects values outside 0–23 and 0–59, by
''' throwing from the Date constructor, while ToDate and ToTimeSpan accept larger values.
''' </summary>
Public Class TimeOfDay
    Implements IComparable(Of TimeOfDay), IComparable, IEquatable(Of TimeOfDay)

#Region "Konstruktoren"

#End Region

#Region "Properities"

    Private _intHour As Integer
    Public Property Hour As Integer
        Get
            Return _intHour
        End Get
        Set(ByVal value As Integer)
            _intHour = value
        End Set
    End Property

    Private _intMinute As Integer
    Public Property Minute As Integer
        Get
            Return _intMinute
        End Get
        Set(ByVal value As Integer)
            _intMinute = value
        End Set
    End Property

#End Region

#Region "Functions"

    Public Shared Function TryParse(ByVal s As String, ByRef result As TimeOfDay) As Boolean

        Dim blnResult As Boolean = False
        Dim currDateTime As Date = Nothing

        ' Strings that already hold a full date and time parse directly. If parsing fails, today's
        ' short date is put in front of the string and parsing is retried in the current culture.
        blnResult = Date.TryParse(s, currDateTime)

        If (Not blnResult) Then

            currDateTime = Now.Date
            s = String.Format("{0} {1}", currDateTime.ToShortDateString, s)
            blnResult = Date.TryParse(s, currDateTime)

        End If

        ' After a failed parse currDateTime is DateTime.MinValue, which equals Nothing.
        ' ToTimeOfDay then returns Nothing, so the caller gets False together with a Nothing
        ' result.
        result = ToTimeOfDay(currDateTime)

        Return blnResult

    End Function

    Public Shared Function ToTimeOfDay(ByVal Timespan As TimeSpan) As TimeOfDay

        ' A zero TimeSpan equals Nothing, and both branches then give 00:00. Only the Hours and
        ' Minutes components are kept, so 1 day 2 h 5 min becomes 02:05, and negative spans give
        ' negative fields.
        If (Timespan = Nothing) = False Then

            Dim TimeOfDay As New TimeOfDay
            TimeOfDay.Hour = Timespan.Hours
            TimeOfDay.Minute = Timespan.Minutes

            Return TimeOfDay

        Else

            Return New TimeOfDay

        End If

    End Function

    Public Shared Function ToTimeOfDay(ByVal [Date] As DateTime) As TimeOfDay

        ' Only DateTime.MinValue equals Nothing and yields Nothing; midnight on any other day
        ' gives 00:00.
        If ([Date] = Nothing) = False Then

            Dim TimeOfDay As New TimeOfDay
            TimeOfDay.Hour = [Date].Hour
            TimeOfDay.Minute = [Date].Minute

            Return TimeOfDay

        Else

            Return Nothing

        End If

    End Function

    Public Shared Function ToTimeOfDay(ByVal [Date] As Date?) As TimeOfDay

        If ([Date].HasValue = True) Then

            Dim TimeOfDay As New TimeOfDay
            TimeOfDay.Hour = [Date].Value.Hour
            TimeOfDay.Minute = [Date].Value.Minute

            Return TimeOfDay

        Else

            Return Nothing

        End If

    End Function

    Public Shared Function ToTimeSpan(ByVal [TimeOfDay] As TimeOfDay) As TimeSpan?

        If (Not [TimeOfDay] Is Nothing) Then

            Return New TimeSpan([TimeOfDay].Hour, [TimeOfDay].Minute, 0)

        Else

            ' A Nothing argument yields a zero span, never Nothing, so the .Value call in the
            ' instance overload cannot hit an empty nullable.
            Return New TimeSpan()

        End If

    End Function

    Public Function ToTimeSpan() As TimeSpan

        Return ToTimeSpan(Me).Value

    End Function

    Public Overrides Function ToString() As String

        ' Builds a Date on day one only to format it, so an Hour outside 0–23 or a Minute outside
        ' 0–59 throws ArgumentOutOfRangeException here.
        Return (New Date(1, 1, 1, Me.Hour, Me.Minute, 0)).ToString("HH:mm")

    End Function

#End Region

#Region "Operators"

    Public Overloads Function [Equals](ByVal [TimeOfDay] As TimeOfDay) As Boolean Implements IEquatable(Of TimeOfDay).Equals

        If [TimeOfDay] Is Nothing Then
            Return False
        End If

        If [TimeOfDay] Is Me Then
            Return True
        End If

        Return Me.Hour = [TimeOfDay].Hour AndAlso Me.Minute = [TimeOfDay].Minute

    End Function

    Public Overrides Function GetHashCode() As Integer

        ' An Integer's hash is its own value, so 01:02 and 02:01 both hash to 3. Equal times still
        ' always share a hash.
        Return Hour.GetHashCode() Xor Minute.GetHashCode()

    End Function

    Public NotOverridable Overrides Function Equals(ByVal obj As [Object]) As Boolean
        Dim rhs As TimeOfDay = TryCast(obj, TimeOfDay)

        If rhs IsNot Nothing Then
            Return [Equals](rhs)
        End If

        Return False
    End Function

    Public Shared Operator =(TimeOfDay1 As TimeOfDay, TimeOfDay2 As TimeOfDay) As Boolean

        ' Object.Equals treats two Nothing operands as equal and a single Nothing operand as
        ' unequal, and otherwise calls the overridden Equals.
        Return Object.Equals(TimeOfDay1, TimeOfDay2)

    End Operator


    Public Shared Operator <>(TimeOfDay1 As TimeOfDay, TimeOfDay2 As TimeOfDay) As Boolean

        Return Not (TimeOfDay1 = TimeOfDay2)

    End Operator


    Public Shared Operator <(TimeOfDay1 As TimeOfDay, TimeOfDay2 As TimeOfDay) As Boolean

        ' With a Nothing operand both < and > return False, so Nothing is neither less than nor
        ' greater than anything.
        If TimeOfDay1 Is Nothing OrElse TimeOfDay2 Is Nothing Then
            Return False
        End If

        If TimeOfDay1.Hour < TimeOfDay2.Hour Then
            Return True
        ElseIf TimeOfDay1.Hour = TimeOfDay2.Hour Then
            Return TimeOfDay1.Minute < TimeOfDay2.Minute
        Else
            Return False
        End If

    End Operator


    Public Shared Operator >(TimeOfDay1 As TimeOfDay, TimeOfDay2 As TimeOfDay) As Boolean

        If TimeOfDay1 Is Nothing OrElse TimeOfDay2 Is Nothing Then
            Return False
        End If

        If TimeOfDay1.Hour > TimeOfDay2.Hour Then
            Return True
        ElseIf TimeOfDay1.Hour = TimeOfDay2.Hour Then
            Return TimeOfDay1.Minute > TimeOfDay2.Minute
        Else
            Return False
        End If

    End Operator


    Public Function ToDate() As DateTime
        Return Me.ToDate(DateTime.Now)
    End Function

    Public Function ToDate(ByVal [Date] As DateTime) As DateTime

        Dim dateCurr As DateTime = [Date].Date

        ' The time part of the given date is dropped first. Values beyond one day roll over, for
        ' example Hour 25 gives 01:00 on the following day.
        dateCurr = dateCurr.AddHours(Me.Hour)
        dateCurr = dateCurr.AddMinutes(Me.Minute)

        Return dateCurr

    End Function

    Public Shared Function ToDate(ByVal [TimeOfDay] As TimeOfDay, ByVal [Date] As DateTime) As Date?

        If ([TimeOfDay] Is Nothing) Then
            Return Nothing
        End If

        Return [TimeOfDay].ToDate([Date])

    End Function

#End Region

#Region "Interfaces"

    Public Overloads Function CompareTo(ByVal other As TimeOfDay) As Integer Implements IComparable(Of TimeOfDay).CompareTo

        ' Nothing sorts before every time. The operands are reversed, so other > Me means this
        ' instance is earlier and the result is -1.
        If other Is Nothing Then
            Return 1
        ElseIf other > Me Then
            Return -1
        ElseIf other < Me Then
            Return 1
        Else
            Return 0
        End If

    End Function

    Public Overloads Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

        ' Any object that is not a TimeOfDay becomes Nothing and compares as smaller, giving 1,
        ' instead of throwing.
        Return CompareTo(TryCast(obj, TimeOfDay))

    End Function

#End Region

End Class
