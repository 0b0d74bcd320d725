' Factory for the customer module's commands. It returns state editing and city lookup from the
' imported Common namespaces, plus customer creation, id generation, contact quick edit and
' customer selection from CustomerManagement.
Imports ViewModels.Common
Imports ViewModels.Common.Commands
Imports ViewModels.CustomerManagement.Commands

Namespace CustomerManagement
    Public Interface ICustomerModuleCommandsFactory

        Function GetEditStatesCommand() As IEditStatesCommand

        Function GetSearchCityByPostCodeCommand() As ISearchCityByPostCodeCommand

        Function GetCreateCustomerCommand() As ICreateCustomerCommand

        Function GetGenerateCustomerIdCommand() As IGenerateCustomerIdCommand

        Function GetQuickEditContactCommand() As IQuickEditContactCommand

        Function GetSelectCustomerCommand() As ISelectCustomerCommand

    End Interface
End Namespace
