Namespace Settlements
    ''' <summary>
    ''' Zuordnung einer Beschäftigung zu einem Abrechnungsmodell
    ''' </summary>
    Public Class ModelAssignment

        ''' <summary>
        ''' Das Abrechnungsmodell
        ''' </summary>
        ''' <returns></returns>
        Public Property Model As SettlementModel

        ''' <summary>
        ''' Die BeschäftigungId
        ''' </summary>
        ''' <returns></returns>
        Public Property EmploymentId As Guid

        ''' <summary>
        ''' Gültig ab
        ''' </summary>
        ''' <returns></returns>
        Public Property ValidFrom As Date?

        ''' <summary>
        ''' Gültig bis
        ''' </summary>
        ''' <returns></returns>
        Public Property ValidTo As Date?

        ''' <summary>
        ''' Treats the span as inside when it overlaps the validity range, with both ends inclusive
        ''' and a missing bound open. Example: valid 1 Mar to 31 Mar, a span of 25 Feb to 1 Mar
        ''' counts as inside.
        ''' </summary>
        Public Function IsTimeSpanInModel(ByVal start As DateTime, ByVal [end] As DateTime) As Boolean
            Return If(Not ValidFrom Is Nothing Or Not ValidTo Is Nothing, (If(ValidFrom Is Nothing OrElse [end] >= ValidFrom, (If(ValidTo Is Nothing, True, start <= ValidTo)), False)), True)
        End Function

    End Class
End Namespace
