' Summarizes tasks for one summary type, holding one numeric value per state in Values.
Namespace TaskManagement
Public Class TaskSummary
    Public Property SummaryId As Guid
    Public Property TypId As Guid
    Public Property Typ As TaskSummaryTyp
    Public Property TypName As String
    Public Property TypShortName As String
    Public Property Values As IEnumerable(Of StateValues)
    ''' <summary>
    ''' Pairs one state's id, name, color and sort position with its summed value.
    ''' </summary>
    Public Class StateValues
        Public Property StateId As Guid
        Public Property StateName As String
        Public Property StateColor As Integer
        Public Property StateSortId As Integer
        Public Property Value As Double
    End Class
End Class
End Namespace
