' Holds one member state's display details and its male and female counts, with the total derived
' from those two counts.
Namespace EventManagement
Public Class MemberStateSummary

    Public Property StateId As Guid
    Public Property StateColor As Integer
    Public Property StateIcon As Byte()
    Public Property StateName As String
    Public Property StateSortId As Integer
    Public Property Males As Integer
    Public Property Females As Integer
    ''' <summary>
    ''' Recomputed on every read rather than stored, so 3 males and 4 females give 7.
    ''' </summary>
    Public ReadOnly Property Total As Integer
        Get
            Return Males + Females
        End Get
    End Property


End Class
End Namespace
