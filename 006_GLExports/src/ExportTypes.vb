''' <summary>
''' Selects which kind of data, times or absences, gets exported.
''' </summary>
Public Enum ExportTypes
    Times
    Absences
End Enum
