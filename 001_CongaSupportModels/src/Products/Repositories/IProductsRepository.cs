/*
 * Declares staging members for products and a query returning the product list.
 */
using System.Collections.Generic;

namespace CongaSupportModels.Products.Repositories
{
  public interface IProductsRepository
  {
    void Add(Product product);
    void Delete(Product product);
    void MarkAsChanged(Product product);
    void ClearChanges();
    IList<Product> GetProducts();
  }
}
