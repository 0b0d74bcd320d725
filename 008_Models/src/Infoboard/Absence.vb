' Carries one absence for a single employment on a single day, with its state and reason details
' flattened into plain properties.
Namespace Infoboard
    Public Class Absence
        Public Property AbsenceUID As Guid
        Public Property EmploymentUID As Guid
        Public Property Day As DateTime
        Public Property State As HumanResourcesEnums.FehlzeitenStatus
        Public Property ReasonColor As Integer
        Public Property ReasonShortname As String
        Public Property ReasonType As HumanResourcesEnums.FehlgrundTyp
    End Class
End Namespace
