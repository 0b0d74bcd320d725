/*
 * Reduced category record: id, color, names and sort position, without kind or symbol.
 */
using System;

namespace CongaSupportModels.Dtf.Common
{
  public class Category
  {
    public Guid Id { get; set; }
    public int Color { get; set; }
    public string Name { get; set; }
    public string Shortname { get; set; }
    public int SortId { get; set; }
  }
}
