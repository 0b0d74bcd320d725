namespace Produktassistent.Products.Models
{
  /// <summary> State of the product document file in the customer easyT folder.</summary>
  public enum DocumentStates
  {
    /// <summary> No <see cref="ProductItem.DocumentUrl"/> specified</summary>
    NotAvailable,

    /// <summary> Downloading from server to customer easyT folder.</summary>
    Downloading,

    /// <summary> Downloading has been finished successfully.</summary>
    Available
  }
}
