/*
 * Declares staging members for diagrams and a query returning every diagram.
 */
using System.Collections.Generic;

namespace CongaSupportModels.Products.Repositories
{
  public interface IDiagramsRepository
  {
    void Add(Diagram diagram);
    void Delete(Diagram diagram);
    void MarkAsChanged(Diagram diagram);
    void ClearChanges();
    IList<Diagram> GetAllDiagrams();
  }
}
