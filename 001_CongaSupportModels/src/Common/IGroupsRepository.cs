/*
 * Declares add, delete, change-marking and change-clearing for groups, plus two queries filtered
 * by GroupTypes.
 */
using System.Collections.Generic;

namespace CongaSupportModels.Common
{
  public interface IGroupsRepository
  {
    void Add(Group group);
    void Delete(Group group);
    void MarkAsChanged(Group group);
    IList<Group> GetCurrentForType(GroupTypes type);
    IList<Group> GetAllForType(GroupTypes type);
    void ClearChanges();
  }
}
