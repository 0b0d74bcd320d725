/*
 * Reduced type record with display fields, default-selection flag, sort position and icon bytes
 * held directly in Icon, without kind or symbol id.
 */
using System;

namespace CongaSupportModels.Dtf.Common
{
  public class Type
  {
    public Guid Id { get; set; }
    public int Color { get; set; }
    public byte[] Icon { get; set; }
    public bool IsSelectedByDefault { get; set; }
    public string Name { get; set; }
    public string Shortname { get; set; }
    public int SortId { get; set; }
  }
}
