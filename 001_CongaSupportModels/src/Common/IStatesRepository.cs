/*
 * Declares add, delete, change-marking and change-clearing for states, plus two
 * StateTypes-filtered queries, one named GetCurrentStatesForType.
 */
using System.Collections.Generic;

namespace CongaSupportModels.Common
{
  public interface IStatesRepository
  {
    void Add(State state);
    void Delete(State state);
    void MarkAsChanged(State state);
    IList<State> GetAllForType(StateTypes type);
    IList<State> GetCurrentStatesForType(StateTypes type);
    void ClearChanges();
  }
}
