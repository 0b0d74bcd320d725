/*
 * Declares staging members for components, a lookup by a set of int ids and a query for all
 * components.
 */
using System.Collections.Generic;

namespace CongaSupportModels.Protocol.Repositories
{
  public interface IComponentsRepository
  {
    void Add(Component component);
    void Delete(Component component);
    void MarkAsChanged(Component component);
    void ClearChanges();
    IList<Component> GetComponents(IEnumerable<int> ids);
    IList<Component> GetAllComponents();
  }
}
