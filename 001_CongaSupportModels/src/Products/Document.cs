/*
 * Full product document record: product and parent ids, names, note, version and validity dates,
 * sort prefix and sort id, a visibility level with password, file bytes in Data and an optional
 * type with its icon.
 */
using System;

namespace CongaSupportModels.Products
{
  public class Document
  {
    public Guid Id { get; set; }
    public Guid ProductId { get; set; }
    public Guid ParentId { get; set; }

    public string Name { get; set; }
    public string FileName { get; set; }
    public string Note { get; set; }

    public DateTime? VersionFrom { get; set; }
    public DateTime? ValidFrom { get; set; }
    public DateTime? ValidUntil { get; set; }

    public string SortPrefix { get; set; }
    public int SortId { get; set; }

    public DocumentVisibility Visibility { get; set; }
    public string Password { get; set; }

    public byte[] Data { get; set; }

    public Guid? TypeId { get; set; }
    public byte[] TypeIcon { get; set; }
  }
}
