/*
 * Serves every kind of portal data from one object, so each part property hands back the same
 * instance and all parts share one base address. Each call builds a path relative to baseUri,
 * opens a new WebClient (UTF-8, with a bearer token only for serial numbers), downloads the answer
 * and, except for document content, reads it as JSON into the requested type.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;
using CongaSupportModels.Dtf.Customers;
using CongaSupportModels.News;
using CongaSupportModels.Products;
using CongaSupportModels.Setups;
using Newtonsoft.Json;

namespace CongaSupportDataClients.WebApi
{
  /// <summary>
  /// Asks the support portal's web API under baseUrl over HTTP, with JSON answers; each call
  /// blocks until the answer is read, and an HTTP error is thrown as a WebException.
  /// </summary>
  public class WebApiClient : IDataClient, ICustomerLoginClient, INewsClient, ISetupsClient,
    ISerialnumbersClient, IProductsClient, IDiagramsClient, IDocumentsClient
  {
    private readonly Uri baseUri;

    public WebApiClient(string baseUrl)
    {
      // Relative paths are resolved below the base, so its last segment must end with a slash.
      baseUri = new Uri(baseUrl.EndsWith("/") ? baseUrl : baseUrl + "/");
    }

    public ICustomerLoginClient CustomerLogin => this;
    public INewsClient News => this;
    public ISetupsClient Setups => this;
    public ISerialnumbersClient Serialnumbers => this;
    public IProductsClient Products => this;
    public IDiagramsClient Diagrams => this;
    public IDocumentsClient Documents => this;

    public string GetCustomerToken(int customerId, string email)
    {
      // A null e-mail is sent as an empty value, and escaping keeps characters such as "&" or "+"
      // from splitting the query; a JSON null answer becomes a null token.
      return Get<string>($"customers/{customerId}/token?email={Uri.EscapeDataString(email ?? "")}");
    }

    public IList<NewsEntry> GetCurrentNews()
    {
      return Get<List<NewsEntry>>("news/current");
    }

    public IList<Setup> GetSetups()
    {
      return Get<List<Setup>>("setups");
    }

    public IList<Serialnumber> GetSerialnumbers(string token)
    {
      // The only request that carries the customer's token.
      return Get<List<Serialnumber>>("serialnumbers", token);
    }

    public IList<Product> GetCurrentProducts()
    {
      return Get<List<Product>>("products/current");
    }

    public Diagram GetStartDiagram()
    {
      return Get<Diagram>("diagrams/start");
    }

    public Diagram GetDiagramById(Guid id)
    {
      return Get<Diagram>($"diagrams/{id}");
    }

    public IList<Document> GetProductDocuments(Guid productId)
    {
      return Get<List<Document>>($"products/{productId}/documents");
    }

    public byte[] GetDocumentData(Guid id)
    {
      // Document content is returned as raw bytes without JSON parsing and without a token.
      using (var client = CreateClient(null))
      {
        return client.DownloadData(new Uri(baseUri, $"documents/{id}/data"));
      }
    }

    private T Get<T>(string path, string token = null)
    {
      using (var client = CreateClient(token))
      {
        // Each request gets its own client, disposed once the body is read and deserialized.
        return JsonConvert.DeserializeObject<T>(client.DownloadString(new Uri(baseUri, path)));
      }
    }

    private static WebClient CreateClient(string token)
    {
      var client = new WebClient { Encoding = Encoding.UTF8 };
      if (token != null)
      {
        // An empty token still adds the header, as "Bearer " alone.
        client.Headers[HttpRequestHeader.Authorization] = "Bearer " + token;
      }
      return client;
    }
  }
}
