/*
 * Declares staging members for product documents and a query for the documents of one product id.
 */
using System;
using System.Collections.Generic;

namespace CongaSupportModels.Products.Repositories
{
  public interface IDocumentsRepository
  {
    void Add(Document document);
    void Delete(Document document);
    void MarkAsChanged(Document document);
    void ClearChanges();
    IList<Document> GetProductDocuments(Guid productId);
  }
}
