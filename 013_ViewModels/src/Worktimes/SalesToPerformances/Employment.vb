Imports HumanResourcesEnums

Namespace Worktimes.SalesToPerformances
    ''' <summary>
    ''' An employment with its worktimes in the adaption period and their totals, as
    ''' IGetPerformanceAdoptionDataCommand gives them.
    ''' </summary>
    Public Class Employment
        Public Property Id As Guid
        Public Property StaffId As Integer
        Public Property Nickname As String
        Public Property Category As MitarbeiterKategorie
        Public Property Image As Byte()
        Public Property WorkedHours As Double
        Public Property Sales As Double
        Public Property Performances As Integer
        Public Property Worktimes As IList(Of Worktime) = New List(Of Worktime)
    End Class
End Namespace
