Namespace Absences
    ''' <summary>
    ''' The data an absence is created from.
    ''' </summary>
    Public Class AbsenceCreationData
    End Class
End Namespace
