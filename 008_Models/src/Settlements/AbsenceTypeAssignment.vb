' Flat record linking a settlement model to an absence type by ids, with each side's name and
' color; it has no logic.
Namespace Settlements

    Public Class AbsenceTypeAssignment
        Sub New()

        End Sub

        Public Property AssignmentUID As Guid
        Public Property ModelUID As Guid
        Public Property ModelName As String
        Public Property ModelColor As Integer
        Public Property TypeUID As Guid
        Public Property TypeName As String
        Public Property TypeColor As Integer
    End Class

End Namespace
