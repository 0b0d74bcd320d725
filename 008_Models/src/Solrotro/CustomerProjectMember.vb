' Plain data holder tying a customer project, an assignment and an employment together, with
' display texts, an image and a sort position.
Imports HumanResourcesEnums

Namespace Solrotro
    Public Class CustomerProjectMember
        Public Property CustomerProjectUID As Guid
        Public Property AssignmentUID As Guid
        Public Property EmploymentUID As Guid


        Public Property EmploymentLong As String
        Public Property EmploymentShort As String
        Public Property EmploymentImage As Byte()

        Public Property MemberFunctionName As String
        ''' <summary>
        ''' Nothing here keeps MemberFunctionName in step with this enum value.
        ''' </summary>
        Public Property MemberFunction As Kundenprojektfunktionen

        Public Property SortId As Integer

    End Class
End Namespace
