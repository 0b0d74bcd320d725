/*
 * Reduced state record with optional group id, display fields, default-selection flag and Sort
 * position, holding icon bytes directly in Icon instead of a symbol id.
 */
using System;

namespace CongaSupportModels.Dtf.Common
{
  public class State
  {
    public Guid Id { get; set; }
    public Guid? GroupId { get; set; }
    public int Color { get; set; }
    public byte[] Icon { get; set; }
    public bool IsSelectedByDefault { get; set; }
    public string Name { get; set; }
    public string Shortname { get; set; }
    public int Sort { get; set; }
  }
}
