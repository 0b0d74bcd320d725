/*
 * Declares add, delete, change-marking and change-clearing for categories, plus two queries
 * filtered by CategoryTypes, with no save method.
 */
using System.Collections.Generic;

namespace CongaSupportModels.Common
{
  public interface ICategoriesRepository
  {
    void Add(Category category);
    void Delete(Category category);
    void MarkAsChanged(Category category);
    IList<Category> GetCurrentForType(CategoryTypes type);
    IList<Category> GetAllForType(CategoryTypes type);
    void ClearChanges();
  }
}
