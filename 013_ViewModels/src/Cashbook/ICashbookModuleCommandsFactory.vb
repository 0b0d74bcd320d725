' Factory for the cashbook module that returns every command the module uses. It mixes cashbook
' commands from Cashbook.Commands with shared ones from Common, Common.Commands,
' CustomerManagement and Employees.Command. One implementation of this interface therefore decides
' which concrete command stands behind each getter.
Imports ViewModels.Cashbook.Commands
Imports ViewModels.Common
Imports ViewModels.Common.Commands
Imports ViewModels.CustomerManagement
Imports ViewModels.Employees.Command

Namespace Cashbook
    Public Interface ICashbookModuleCommandsFactory

        Function GetEditBookingAccountsCommand() As IEditBookingAccountsCommand
        Function GetEditMoneyAccountsCommand() As IEditMoneyAccountsCommand
        Function GetSelectBookingTemplatesCommand() As ISelectTemplatesCommand
        Function GetEditLorvatorAccountsCommand() As IEditLorvatorAccountsCommand
        Function GetEditBookingCommand() As IEditBookingCommand
        ''' <summary>
        ''' Returns a provider of denomination units rather than a command.
        ''' </summary>
        Function GetDeniminationUnitsProvider() As ICultureDenominationUnitsProvider
        Function GetSelectSideTerminalCommand() As ISelectSideTerminalCommand
        Function GetSelectCustomerCommand() As ISelectCustomerCommand
        Function GetSelectEmploymentCommand() As ISelectEmploymentCommand
        ''' <summary>
        ''' The category, group, types and states editors returned here are shared Common commands,
        ''' and their edit methods take the enum kind to edit.
        ''' </summary>
        Function GetEditCategoriesCommand() As IEditCategoriesCommand
        Function GetEditGroupsCommand() As IEditGroupsCommand
        Function GetSymbolCommand() As ISelectSymbolCommand
        Function GetEditTypesCommand() As IEditTypesCommand
        Function EditStatesCommand() As IEditStatesCommand
        Function GetGetObjectNameCommand() As IGetObjectNameCommand

    End Interface
End Namespace
