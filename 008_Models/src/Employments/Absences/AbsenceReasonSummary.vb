' Carries one absence reason's display data, an employment id, and three Double amounts split by
' approval state.
Imports HumanResourcesEnums

Namespace Employments.Absences

    Public Class AbsenceReasonSummary

        Public Property ReasonId As Guid
        Public Property Name As String
        Public Property SortId As Integer
        Public Property Color As Integer
        Public Property ReasonType As FehlgrundTyp

        Public Property EmploymentId As Guid
        Public Property Approved As Double
        Public Property Requested As Double
        Public Property Declined As Double

    End Class

End Namespace
