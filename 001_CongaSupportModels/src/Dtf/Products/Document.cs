/*
 * Reduced product document record linking a required product id and an optional type id to a name
 * and file name.
 */
using System;

namespace CongaSupportModels.Dtf.Products
{
  public class Document
  {
    public Guid Id { get; set; }
    public Guid ProductId { get; set; }
    public Guid? TypeId { get; set; }

    public string Name { get; set; }
    public string FileName { get; set; }
  }
}
