/*
 * Record joining a customer, a component by int id and name, an employment id and an optional call
 * date.
 */
using System;

namespace CongaSupportModels.Protocol
{
  public class ComponentProtocol
  {
    public int CustomerId { get; set; }
    public string CustomerName { get; set; }

    public int ComponentId { get; set; }
    public string ComponentName { get; set; }

    public Guid EmploymentId { get; set; }

    public DateTime? CallDate { get; set; }
  }
}
