/*
 * Data record for a type entry with display fields, default-selection flag, a TypeTypes kind in
 * ObjectType and optional symbol; within this namespace, Type means this class.
 */
using System;

namespace CongaSupportModels.Common
{
  public class Type
  {
    public Guid Id { get; set; }
    public int Color { get; set; }
    public bool IsSelectedByDefault { get; set; }
    public string Name { get; set; }
    public string Shortname { get; set; }
    public int SortId { get; set; }
    public TypeTypes ObjectType { get; set; }
    public Guid? SymbolId { get; set; }
    public byte[] SymbolIcon { get; set; }
  }
}
