/*
 * Declares the same staging and query members for types; here Type resolves to this namespace's
 * Type class, not System.Type.
 */
using System.Collections.Generic;

namespace CongaSupportModels.Common
{
  public interface ITypesRepository
  {
    void Add(Type type);
    void Delete(Type type);
    void MarkAsChanged(Type type);
    IList<Type> GetCurrentForType(TypeTypes type);
    IList<Type> GetAllForType(TypeTypes type);
    void ClearChanges();
  }
}
