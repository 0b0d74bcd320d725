/*
 * Protocol component record keyed by an int id, with product, release state, validity window, sort
 * position and optional category and group ids; an unset ProductId reads as TeamOnline and State
 * as Preview.
 */
using System;

namespace CongaSupportModels.Protocol
{
  public class Component
  {
    public int Id { get; set; }
    public bool IsSystemComponent { get; set; }
    public ComponentProducts ProductId { get; set; }
    public string Name { get; set; }
    public int SortId { get; set; }
    public ComponentStates State { get; set; }
    public DateTime? ValidFrom { get; set; }
    public DateTime? ValidUntil { get; set; }

    public Guid? CategoryId { get; set; }
    public Guid? GroupId { get; set; }
  }
}
