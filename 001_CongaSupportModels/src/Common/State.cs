/*
 * Data record for a state: optional group id, display fields, default-selection flag, a Sort
 * position, a StateTypes kind and an optional symbol id with icon bytes.
 */
using System;

namespace CongaSupportModels.Common
{
  public class State
  {
    public Guid Id { get; set; }
    public Guid? GroupId { get; set; }
    public int Color { get; set; }
    public bool IsSelectedByDefault { get; set; }
    public string Name { get; set; }
    public string Shortname { get; set; }
    public int Sort { get; set; }
    public StateTypes Type { get; set; }
    public Guid? SymbolId { get; set; }
    public byte[] SymbolIcon { get; set; }
  }
}
