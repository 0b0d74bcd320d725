' Exposes the category and group selection command; the document factory returns the same type.
Namespace Common.Commands
    Public Interface ISelectCategoryGroupCommandCommandComponent

        Function GetSelectCategoryAndGroupCommand() As ISelectCategoryGroupCommand

    End Interface
End Namespace
