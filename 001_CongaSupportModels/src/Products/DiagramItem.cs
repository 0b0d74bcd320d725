/*
 * A serializable link from a diagram item to a product and a next diagram, with a converter that
 * writes it as "ProductId;NextDiagram" GUID text and parses it back, using Guid.Empty in the text
 * for a null id.
 */
using System;
using Models.Common;

namespace CongaSupportModels.Products
{
  [Serializable]
  public class DiagramItem
  {
    public Guid? NextDiagram { get; set; }
    public Guid? ProductId { get; set; }
  }

  public class DiagramItemConverter : IOneTypeObjectConverterWrapper
  {
    private static DiagramItem EmptyItem = new DiagramItem();

    public System.Type Type
    {
      get { return typeof (DiagramItem); }
    }

    public object FromString(string str)
    {
      if (string.IsNullOrWhiteSpace(str))
      {
        // Blank or null input returns the one shared static instance, whose ids are both null.
        return EmptyItem;
      }

      var result = new DiagramItem();
      var values = str.Split(';');

      result.ProductId = GetGuidValue(values, 0);
      result.NextDiagram = GetGuidValue(values, 1);

      return result;
    }

    private static Guid? GetGuidValue(string[] values, int index)
    {
      // A missing segment counts as Guid.Empty and so becomes null; a present segment that is not
      // GUID text, including an empty one, makes Guid.Parse throw.
      var guid = (values.Length > index ? Guid.Parse(values[index]) : Guid.Empty);
      return guid == Guid.Empty 
        ? (Guid?) null 
        : guid;
    }

    public string ToString(object obj)
    {
      var item = (DiagramItem) (obj ?? EmptyItem);

      // For example, a set ProductId with a null NextDiagram writes the product GUID, ';' and
      // Guid.Empty's text, which FromString turns back into a null NextDiagram; null obj writes
      // two Guid.Empty values.
      return string.Format("{0};{1}",
        item.ProductId ?? Guid.Empty,
        item.NextDiagram ?? Guid.Empty);
    }
  }
}
