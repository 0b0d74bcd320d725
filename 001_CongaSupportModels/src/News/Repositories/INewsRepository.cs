/*
 * Declares staging members for news entries and a GetNews query; getOld defaults to false, a value
 * compiled into each call that omits it.
 */
using System.Collections.Generic;

namespace CongaSupportModels.News.Repositories
{
  public interface INewsRepository
  {
    void Add(NewsEntry entry);
    void Delete(NewsEntry entry);
    void MarkAsChanged(NewsEntry entry);
    IList<NewsEntry> GetNews(bool getOld = false);
    void ClearChanges();
  }
}
