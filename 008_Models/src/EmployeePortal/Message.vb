' Holds one message's title and text, each with its own color, font name and size. It also carries
' optional deadline and expiry dates, a priority and a processing flag.
Imports HumanResourcesEnums
Namespace EmployeePortal
Public Class Message
    Property MessageUID As Guid
    Property BackColor As Integer
    Property Deadline As Nullable(Of Date)
    Property Expiry As Nullable(Of Date)
    Property NeedsProcessing As Boolean
    Property Priority As NachrichtenWichtigkeit
    Property Text As String
    Property TextColor As Integer
    Property TextFontName As String
    Property TextFontSize As Single
    Property Title As String
    Property TitleColor As Integer
    Property TitleFontName As String
    Property TitleFontSize As Single
End Class
End Namespace
