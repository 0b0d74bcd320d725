' Stores a business's threshold bounds and colors, valid from a date, and picks the color for a
' value.
Imports HumanResourcesEnums

Namespace Analysis
Public Class Threshold

    Public Property BusinessId As Guid
    Public Property Colors As Integer()
    Public Property Type As SchwellenTypen
    Public Property Values As Double()
    Public Property ValidFrom As Date

    ''' <summary>
    ''' Returns defaultColor below Values(0), else the color of the first inclusive range containing
    ''' val. For example, with Values {0,10,20}, 10 gives Colors(0), 15 gives Colors(1) and 25 falls
    ''' through to Colors(6).
    ''' </summary>
    Public Function GetThresholdColor(val As Double, defaultColor As Integer) As Integer

        If val < Values(0) Then Return defaultColor
        For index = 0 To Values.Count - 2
            If val >= Values(index) AndAlso val <= Values(index + 1) Then _
                Return Colors(index)
        Next

        Return Colors(6)
    End Function
End Class
End Namespace
