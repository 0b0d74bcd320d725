/*
 * Bundles the category, group, state and type repositories; saving is declared only here, since
 * those repository interfaces declare ClearChanges but no save.
 */
namespace CongaSupportModels.Common
{
  public interface ICommonUnitOfWork
  {
    ICategoriesRepository Categories { get; }
    IGroupsRepository Groups { get; }
    IStatesRepository States { get; }
    ITypesRepository Types { get; }

    void ClearChanges();
    void SaveChanges();
  }
}
