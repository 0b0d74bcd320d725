Namespace Command.Interface
    ''' <summary>
    ''' Marks an interface as a command that the program's caller hands in; it adds no members.
    ''' </summary>
    Public Interface ICommand
    End Interface
End Namespace
