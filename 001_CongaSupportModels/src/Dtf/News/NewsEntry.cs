/*
 * Reduced news record: id, optional type id, visibility window with required start and optional
 * end, text and title.
 */
using System;

namespace CongaSupportModels.Dtf.News
{
  public class NewsEntry
  {
    public Guid Id { get; set; }
    public Guid? TypeId { get; set; }

    public DateTime VisibleFrom { get; set; }
    public DateTime? VisibleUntil { get; set; }

    public string Text { get; set; }
    public string Title { get; set; }
  }
}
