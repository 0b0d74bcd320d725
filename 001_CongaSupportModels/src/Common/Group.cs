/*
 * Data record for a group holding category ids, display fields and a GroupTypes kind; the
 * constructor starts Categories as an empty list, so a new Group's list is non-null until
 * reassigned.
 */
using System;
using System.Collections.Generic;

namespace CongaSupportModels.Common
{
  public class Group
  {
    public Guid Id { get; set; }
    public IList<Guid> Categories { get; set; }
    public int Color { get; set; }
    public string Name { get; set; }
    public bool OnlyForDefinedCategories { get; set; }
    public string Shortname { get; set; }
    public int SortId { get; set; }
    public GroupTypes Type { get; set; }

    public Group()
    {
      Categories = new List<Guid>();
    }
  }
}
