/*
 * Hands out command objects for the product assistant through the IProductAssistantCommands
 * interface, so callers depend only on interfaces. Every getter builds a new instance on each
 * call. The enable and the enabled-check service broker getters each return their own new
 * ServiceBrokerCommands object, which implements both interfaces.
 */
using DatabaseCommands.Common;
using DatabaseCommands.ProductAssistant;
using FileCommands.Customers;
using ViewModels.CustomerManagement;
using ViewModels.IO.Commands;
using ViewModels.ProductAssistant;

namespace Produktassistent.Commands
{
  public class ProductAssistantCommandFactory : IProductAssistantCommands
  {
    #region methods

    public ICheckDatabaseConnectionCommand GetCheckDatabaseConnectionCommand()
    {
      return new CheckDatabaseConnectionCommand();
    }

    public IGetConnectionInfoFromEnvironmentCommand GetConnectionFromEnvironmentCommand()
    {
      // The fully qualified name selects the type from the FileCommands namespace.
      return new FileCommands.GetConnectionInfoCommand();
    }

    public ICreateSerialnumbersFileCommand GetCreateSerialnumberFileCommand()
    {
      return new CreateSerialnumbersFileCommand();
    }

    public IEnableServiceBrokerCommand GetEnableServiceBrokerCommand()
    {
      return new ServiceBrokerCommands();
    }

    public IServiceBrokerEnabledCommand GetServiceBrokerEnabledCommand()
    {
      return new ServiceBrokerCommands();
    }

    #endregion
  }
}
