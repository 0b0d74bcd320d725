/*
 * Data record for a product: id, color, sort position, name and short name.
 */
using System;

namespace CongaSupportModels.Products
{
  public class Product
  {
    public Guid Id { get; set; }
    public int Color { get; set; }
    public int SortId { get; set; }
    public string Name { get; set; }
    public string Shortname { get; set; }
  }
}
