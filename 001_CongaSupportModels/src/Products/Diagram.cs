/*
 * Data record for a named diagram with raw Data bytes and a start-diagram flag.
 */
using System;

namespace CongaSupportModels.Products
{
  public class Diagram
  {
    public Guid Id { get; set; }
    public bool IsStartDiagram { get; set; }
    public string Name { get; set; }
    public byte[] Data { get; set; }
  }
}
