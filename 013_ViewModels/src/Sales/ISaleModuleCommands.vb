' Supplies four deletability checks. Each takes an Integer stock and an Integer item key and
' resolves to a Boolean.
Namespace Sales
    Public Interface ISaleModuleCommands

        Function GetCheckArticleDeletabilityCommand() As Commands.ICheckArticleDeletabilityCommand
        Function GetCheckArticleGroupDeletabilityCommand() As Commands.ICheckArticleGroupDeletabilityCommand
        Function GetCheckMainGroupDeletabilityCommand() As Commands.ICheckMainGroupDeletabilityCommand
        Function GetCheckWaiterDeletabilityCommand() As Commands.ICheckWaiterDeletabilityCommand

    End Interface
End Namespace
