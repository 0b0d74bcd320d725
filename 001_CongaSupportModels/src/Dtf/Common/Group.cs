/*
 * Reduced group record: id, color, names and sort position, without category list or kind.
 */
using System;

namespace CongaSupportModels.Dtf.Common
{
  public class Group
  {
    public Guid Id { get; set; }
    public int Color { get; set; }
    public string Name { get; set; }
    public string Shortname { get; set; }
    public int SortId { get; set; }
  }
}
