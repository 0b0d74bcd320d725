''' <summary>
''' Holds one shift model: identifying and display data, plus a target (Soll) and absence (Fehl)
''' value in hours and in days for each weekday, stored as 28 separate Double properties. The
''' Ermittle functions take a weekday and return the matching stored property(ies), so callers never
''' need to know the weekday suffixes. ErmittleFehlvorgabe takes a full Date and returns absence
''' hours and days together. The others take a DayOfWeek and return one value each. The constructor
''' ensures the related ADR_Sollschichtenmodelle collection exists before any caller touches it.
''' </summary>
Public Class FST_Sollschichtenmodelle

    Public Sub New()
        ' Starts with an empty HashSet, so the collection is not Nothing on a new instance unless
        ' a caller reassigns it.
        Me.ADR_Sollschichtenmodelle = New HashSet(Of ADR_Sollschichtenmodelle)()
    End Sub

    ''' <summary>
    ''' Only the weekday of the date matters; the time and calendar date are ignored. Each call
    ''' returns a new array. For example, a date that falls on a Wednesday yields {FehlStdMI,
    ''' FehlTagMI}. The values match ErmittleFehlstunden and ErmittleFehltage for the same weekday.
    ''' </summary>
    Public Function ErmittleFehlvorgabe(tag As Date) As Double()

        ' Declaring with upper bound 1 gives two elements, both 0 until a Case assigns them.
        Dim grundwert(1) As Double 'Grundwert[0] ist die Anzahl an Fehlstunden, ...[1] ist die Anzahl der Fehltage entsprechend des übergebenen Tages

        Select Case tag.DayOfWeek

            Case DayOfWeek.Monday
                grundwert(0) = Me.FehlStdMO
                grundwert(1) = Me.FehlTagMO
            Case DayOfWeek.Tuesday
                grundwert(0) = Me.FehlStdDI
                grundwert(1) = Me.FehlTagDI
            Case DayOfWeek.Wednesday
                grundwert(0) = Me.FehlStdMI
                grundwert(1) = Me.FehlTagMI
            Case DayOfWeek.Thursday
                grundwert(0) = Me.FehlStdDO
                grundwert(1) = Me.FehlTagDO
            Case DayOfWeek.Friday
                grundwert(0) = Me.FehlStdFR
                grundwert(1) = Me.FehlTagFR
            Case DayOfWeek.Saturday
                grundwert(0) = Me.FehlStdSA
                grundwert(1) = Me.FehlTagSA
            Case DayOfWeek.Sunday
                grundwert(0) = Me.FehlStdSO
                grundwert(1) = Me.FehlTagSO
            ' Date.DayOfWeek always yields Sunday through Saturday, so this branch never runs
            ' here; if it did, the array would stay {0, 0}.
            Case Else

        End Select

        Return grundwert

    End Function

    ''' <summary>
    ''' Returns the stored target hours for the weekday. DayOfWeek.Friday gives SollStdFR, and
    ''' DayOfWeek.Sunday gives SollStdSO.
    ''' </summary>
    Public Function ErmittleSollstunden(dayOfWeek As DayOfWeek) As Double

        Select Case dayOfWeek

            Case DayOfWeek.Monday
                Return Me.SollStdMO
            Case DayOfWeek.Tuesday
                Return Me.SollStdDI
            Case DayOfWeek.Wednesday
                Return Me.SollStdMI
            Case DayOfWeek.Thursday
                Return Me.SollStdDO
            Case DayOfWeek.Friday
                Return Me.SollStdFR
            Case DayOfWeek.Saturday
                Return Me.SollStdSA
            Case DayOfWeek.Sunday
                Return Me.SollStdSO
            Case Else
                ' 0D is a Decimal literal widened to Double, so a value outside Sunday to
                ' Saturday, such as CType(7, DayOfWeek), returns 0.0.
                Return 0D
        End Select

    End Function

    ''' <summary>
    ''' Returns the stored target days for the weekday, with the same mapping and the same 0.0
    ''' fallback as ErmittleSollstunden.
    ''' </summary>
    Public Function ErmittleSolltage(dayOfWeek As DayOfWeek) As Double

        Select Case dayOfWeek

            Case DayOfWeek.Monday
                Return Me.SollTagMO
            Case DayOfWeek.Tuesday
                Return Me.SollTagDI
            Case DayOfWeek.Wednesday
                Return Me.SollTagMI
            Case DayOfWeek.Thursday
                Return Me.SollTagDO
            Case DayOfWeek.Friday
                Return Me.SollTagFR
            Case DayOfWeek.Saturday
                Return Me.SollTagSA
            Case DayOfWeek.Sunday
                Return Me.SollTagSO
            Case Else
                Return 0D
        End Select

    End Function

    ''' <summary>
    ''' Returns the stored absence hours for the weekday. This equals index 0 of ErmittleFehlvorgabe
    ''' for a date on that weekday.
    ''' </summary>
    Public Function ErmittleFehlstunden(dayOfWeek As DayOfWeek) As Double

        Select Case dayOfWeek

            Case DayOfWeek.Monday
                Return Me.FehlStdMO
            Case DayOfWeek.Tuesday
                Return Me.FehlStdDI
            Case DayOfWeek.Wednesday
                Return Me.FehlStdMI
            Case DayOfWeek.Thursday
                Return Me.FehlStdDO
            Case DayOfWeek.Friday
                Return Me.FehlStdFR
            Case DayOfWeek.Saturday
                Return Me.FehlStdSA
            Case DayOfWeek.Sunday
                Return Me.FehlStdSO
            Case Else
                Return 0D
        End Select

    End Function

    ''' <summary>
    ''' Returns the stored absence days for the weekday. This equals index 1 of ErmittleFehlvorgabe
    ''' for a date on that weekday.
    ''' </summary>
    Public Function ErmittleFehltage(dayOfWeek As DayOfWeek) As Double

        Select Case dayOfWeek

            Case DayOfWeek.Monday
                Return Me.FehlTagMO
            Case DayOfWeek.Tuesday
                Return Me.FehlTagDI
            Case DayOfWeek.Wednesday
                Return Me.FehlTagMI
            Case DayOfWeek.Thursday
                Return Me.FehlTagDO
            Case DayOfWeek.Friday
                Return Me.FehlTagFR
            Case DayOfWeek.Saturday
                Return Me.FehlTagSA
            Case DayOfWeek.Sunday
                Return Me.FehlTagSO
            Case Else
                Return 0D
        End Select

    End Function

    Public Property SollschichtenmodellUID As Guid

    Public Property SollschichtenmodellId As Integer

    Public Property Bezeichnung As String

    Public Property Kürzel As String

    Public Property SortId As Integer

    Public Property Farbe As Integer

    Public Property Fehlvorgabe As Integer

    Public Property Stundenbasis As Integer

    ''' <summary>
    ''' Nullable, so callers must handle a missing value before using it in arithmetic.
    ''' </summary>
    Public Property Stundendurchschnitt As Nullable(Of Double)

    Public Property FehlNullSetzen As Boolean

    Public Property SollNullSetzen As Boolean

    Public Property Aktuell As Boolean

    ''' <summary>
    ''' The suffixes MO, DI, MI, DO, FR, SA, SO correspond to Monday through Sunday, as the Select
    ''' Case blocks above map them. Renaming any of these properties requires updating those
    ''' lookups.
    ''' </summary>
    Public Property SollStdMO As Double

    Public Property SollTagMO As Double

    Public Property FehlStdMO As Double

    Public Property FehlTagMO As Double

    Public Property SollStdDI As Double

    Public Property SollTagDI As Double

    Public Property FehlStdDI As Double

    Public Property FehlTagDI As Double

    Public Property SollStdMI As Double

    Public Property SollTagMI As Double

    Public Property FehlStdMI As Double

    Public Property FehlTagMI As Double

    Public Property SollStdDO As Double

    Public Property SollTagDO As Double

    Public Property FehlStdDO As Double

    Public Property FehlTagDO As Double

    Public Property SollStdFR As Double

    Public Property SollTagFR As Double

    Public Property FehlStdFR As Double

    Public Property FehlTagFR As Double

    Public Property SollStdSA As Double

    Public Property SollTagSA As Double

    Public Property FehlStdSA As Double

    Public Property FehlTagSA As Double

    Public Property SollStdSO As Double

    Public Property SollTagSO As Double

    Public Property FehlStdSO As Double

    Public Property FehlTagSO As Double

    Public Property Storno As Boolean

    ''' <summary>
    ''' Overridable, so a derived type may replace the accessor. The constructor assigns the initial
    ''' empty set.
    ''' </summary>
    Public Overridable Property ADR_Sollschichtenmodelle As ICollection(Of ADR_Sollschichtenmodelle)


End Class
