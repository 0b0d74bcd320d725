' Describes a named shift with color, number and short name, plus From and Until as TimeSpan
' values that may be unset.
Namespace Plans
    Public Class Shift
        Public Property Id As Guid
        Public Property Color As Integer
        Public Property Name As String
        Public Property Number As Integer
        Public Property Shortname As String
        Public Property From As TimeSpan?
        Public Property Until As TimeSpan?
    End Class
End Namespace
