using System;
using System.Collections.Generic;
using CongaSupportModels.Dtf.Customers;
using CongaSupportModels.News;
using CongaSupportModels.Products;
using CongaSupportModels.Setups;

namespace CongaSupportDataClients
{
  /// <summary>
  /// Access to the support portal, one part for each kind of data it serves.
  /// </summary>
  public interface IDataClient
  {
    ICustomerLoginClient CustomerLogin { get; }
    INewsClient News { get; }
    ISetupsClient Setups { get; }
    ISerialnumbersClient Serialnumbers { get; }
    IProductsClient Products { get; }
    IDiagramsClient Diagrams { get; }
    IDocumentsClient Documents { get; }
  }

  public interface ICustomerLoginClient
  {
    /// <summary>
    /// Gives the access token of the customer, or null when the portal does not know the customer
    /// id with that e-mail.
    /// </summary>
    string GetCustomerToken(int customerId, string email);
  }

  public interface INewsClient
  {
    IList<NewsEntry> GetCurrentNews();
  }

  public interface ISetupsClient
  {
    IList<Setup> GetSetups();
  }

  public interface ISerialnumbersClient
  {
    /// <summary>
    /// The serial numbers of the customer whose access token is given.
    /// </summary>
    IList<Serialnumber> GetSerialnumbers(string token);
  }

  public interface IProductsClient
  {
    IList<Product> GetCurrentProducts();
  }

  public interface IDiagramsClient
  {
    Diagram GetStartDiagram();
    Diagram GetDiagramById(Guid id);
  }

  public interface IDocumentsClient
  {
    /// <summary>
    /// The documents of a product without their content, which GetDocumentData gives.
    /// </summary>
    IList<Document> GetProductDocuments(Guid productId);
    byte[] GetDocumentData(Guid id);
  }
}
