Imports ViewModels.Command.Interface

Namespace Employees
    ''' <summary>
    ''' Declares no members of its own; everything comes from the inherited ICommand.
    ''' </summary>
    Partial Public Interface IGetEmploymentCommand
        Inherits ICommand
    End Interface
End Namespace
