''' <summary>
''' Model of inclination sectors (Neigungssektoren) that a questionnaire (Fragebögen) evaluates
''' its answers by.
''' </summary>
Public Class Neigungsmodelle

    Public Property ModellUID As System.Guid
    Public Property Titel As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Storno As Boolean

End Class
