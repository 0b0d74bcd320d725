' Describes a terminal with its authorization code, number, names, sort position, status and
' optional validity range. The properties under the Shift marker carry a user ID and name, and
' UserId is nullable, so no user may be set.
Imports HumanResourcesEnums

Namespace Organization
    Public Class Terminal
        Public Property Id As Guid
        Public Property AuthorizationCode As String
        Public Property Name As String
        Public Property Number As Integer
        Public Property Shortname As String

        Public Property SortId As Integer
        Public Property State As TerminalStatuswerte
        Public Property ValidFrom As Date?
        Public Property ValidUntil As Date?

        '#Shift
        Public Property UserId As Guid?
        Public Property Username As String
        '#End
    End Class
End Namespace
