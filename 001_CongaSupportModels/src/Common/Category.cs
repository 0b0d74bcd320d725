/*
 * Plain data record for a category: id, color, names, sort position, a CategoryTypes kind and an
 * optional symbol id with icon bytes.
 */
using System;

namespace CongaSupportModels.Common
{
  public class Category
  {
    public Guid Id { get; set; }
    public int Color { get; set; }
    public string Name { get; set; }
    public string Shortname { get; set; }
    public int SortId { get; set; }
    public CategoryTypes Type { get; set; }

    public Guid? SymbolId { get; set; }
    public byte[] SymbolIcon { get; set; }
  }
}
