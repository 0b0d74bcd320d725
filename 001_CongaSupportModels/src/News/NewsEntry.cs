/*
 * News record whose optional type id comes with that type's icon bytes, plus a visibility window
 * with required start and optional end.
 */
using System;

namespace CongaSupportModels.News
{
  public class NewsEntry
  {
    public Guid Id { get; set; }
    public DateTime VisibleFrom { get; set; }
    public DateTime? VisibleUntil { get; set; }

    public string Text { get; set; }
    public string Title { get; set; }

    public Guid? TypeId { get; set; }
    public byte[] TypeIcon { get; set; }
  }
}
