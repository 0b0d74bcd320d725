' Holds one absence day for an employment, with its request data (day, note, program) and a state
' with a note. The Additionals region adds fields that describe the absence's reason.
Imports HumanResourcesEnums
Namespace EmployeePortal
Public Class Absence
    Public Property AbsenceUID As Guid
    Public Property Day As Date
    Public Property EmploymentUID As Guid
    Public Property GroupUID As Guid
    Public Property RequestDay As Date
    Public Property RequestNote As String
    Public Property RequestProgram As Integer
    Public Property State As FehlzeitenStatus
    Public Property StateNote As String

#Region "Additionals"

    Public Property ReasonUID As Guid
    Public Property ReasonColor As Integer
    Public Property ReasonName As String
    Public Property ReasonType As FehlgrundTyp

#End Region
End Class
End Namespace
