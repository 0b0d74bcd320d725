' Holds one employment's wish for a day, flattened with the employee, absence and wish-type
' display data it needs. UpdateFrom refreshes an existing Wish in place from another one: it
' replaces Note and the absence and wish-type fields, and keeps Day and all employment and
' employee fields. CreateWishPresets carries an optional day and event id for starting a new wish.
Namespace Wishes

    Public Class Wish

        Public Property Day As Date
        Public Property Note As String

        Public Property EmploymentId As Guid
        Public Property EmploymentBusinessId As Guid
        Public Property EmploymentDepartmentId As Guid
        Public Property EmployeeColor As Integer
        Public Property EmployeeNickname As String
        Public Property EmployeeShortname As String
        Public Property EmploymentMonthHoursContract As Double
        Public Property EmploymentMonthHoursMax As Double

        ''' <summary>
        ''' Nullable, so a wish with no linked absence has Nothing here, while the other ids are
        ''' plain Guids.
        ''' </summary>
        Public Property AbsenceId As Guid?
        Public Property AbsenceReasonColor As Integer
        Public Property AbsenceReasonShortname As String

        Public Property WishtypeId As Guid
        Public Property WishtypeColor As Integer
        Public Property WishtypeInternal As HumanResourcesEnums.WunschartEnum
        Public Property WishtypeShortname As String
        Public Property WishtypeSort As Integer

        ''' <summary>
        ''' Nimmt die Daten für diesen Wunsch von einem anderen Wunsch.
        ''' Die Daten müssen bereits von der Datenebene geladen worden sein.
        ''' </summary>
        Public Sub UpdateFrom(other As Wish)

            ' other is dereferenced directly, so it must not be Nothing.
            AbsenceId = other.AbsenceId
            AbsenceReasonColor = other.AbsenceReasonColor
            AbsenceReasonShortname = other.AbsenceReasonShortname

            Note = other.Note
            WishtypeId = other.WishtypeId
            WishtypeColor = other.WishtypeColor
            WishtypeInternal = other.WishtypeInternal
            WishtypeShortname = other.WishtypeShortname
            WishtypeSort = other.WishtypeSort

        End Sub
    End Class

    Public Class CreateWishPresets

        Public Day As Date?
        Public EventId As Guid?

    End Class

End Namespace
