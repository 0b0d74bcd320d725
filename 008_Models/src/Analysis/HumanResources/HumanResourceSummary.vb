' Holds the joined, present, left and current employee counts for one business and department
' within an interval. It also offers a helper that starts a fresh row for the same business and
' department.
Namespace Analysis.HumanResources
Public Class HumanResourceSummary
    Public Property IntervalIndex As String
    Public Property IntervalVon As Date
    Public Property IntervalBis As Date
    Public Property BetriebId As Guid
    Public Property BetriebName As String
    Public Property BetriebSortId As Integer
    Public Property AbteilungId As Guid
    Public Property AbteilungName As String
    Public Property AbteilungSortId As Integer
    Public Property EingetreteneMitarbeiter As Integer
    Public Property AnwesendeMitarbeiter As Integer
    Public Property AusgetreteneMitarbeiter As Integer
    Public Property AktuelleMitarbeiter As Integer

    ''' <summary>
    ''' Copies only the business and department IDs, names and sort IDs into a new instance. The
    ''' interval properties and the four counts keep their defaults (Nothing, the minimum date and
    ''' 0), so the caller can fill them for another interval.
    ''' </summary>
    Public Function GetNewFromFilterBase() As HumanResourceSummary
        Return New HumanResourceSummary With {
            .BetriebId = BetriebId,
            .BetriebName = BetriebName,
            .BetriebSortId = BetriebSortId,
            .AbteilungId = AbteilungId,
            .AbteilungName = AbteilungName,
            .AbteilungSortId = AbteilungSortId
        }
    End Function
End Class
End Namespace
