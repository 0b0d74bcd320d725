' Declares a command for editing surcharge groups that returns a Boolean outcome.
Namespace Settlements.Commands
    Public Interface IEditSurchargeGroups
        Function EditGroups() As Boolean
    End Interface
End Namespace
