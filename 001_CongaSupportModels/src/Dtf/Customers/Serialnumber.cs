/*
 * Record for a serial number: id, the Number text and integer Check, Net, Type and Version fields.
 */
using System;

namespace CongaSupportModels.Dtf.Customers
{
  public class Serialnumber
  {
    public Guid Id { get; set; }

    public int Check { get; set; }
    public int Net { get; set; }
    public string Number { get; set; }
    public int Type { get; set; }
    public int Version { get; set; }
  }
}
