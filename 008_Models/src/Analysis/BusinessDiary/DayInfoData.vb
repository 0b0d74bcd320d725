' Holds a named daily figure whose value may be absent, plus a note.
Namespace Analysis.BusinessDiary
    Public Class DayInfoData
        Public Property Name As String
        Public Property Value As Double?
        Public Property Note As String
    End Class
End Namespace
