Imports HumanResourcesEnums

Namespace TaskManagement
    ''' <summary>
    ''' One recorded change to a task. Time is nullable, so an entry may carry no timestamp.
    ''' </summary>
    Public Class TaskHistoryEntry

        ''' <summary>
        ''' UID, primary Key of the entry
        ''' </summary>
        Property HistoryEntryUID As Guid

        ''' <summary>
        ''' The action of the entry
        ''' </summary>
        Property Action As TaskHistorieAktionen

        ''' <summary>
        ''' Name of the action
        ''' </summary>
        ReadOnly Property ActionName As String
            Get
                ' Computed from Action on every read and never stored, so it always follows the
                ' current Action value.
                Return EnumNames.GetGermanName(Action)
            End Get
        End Property

        ''' <summary>
        ''' Affected Program
        ''' </summary>
        Property ProgramId As Integer

        ''' <summary>
        ''' Uid of the task
        ''' </summary>
        Property TaskUID As Guid

        ''' <summary>
        ''' Time of the entry
        ''' </summary>
        Property Time As DateTime?

        ''' <summary>
        ''' User who has made the entry
        ''' </summary>
        Property EmploymentUID As Guid

        ''' <summary>
        ''' Name of the user
        ''' </summary>
        Property EmploymentName As String

        ''' <summary>
        ''' Note of the entry
        ''' </summary>
        Property Note As String


    End Class
End Namespace
