using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml.Linq;
using CongaSupportDataClients;
using CongaSupportDataClients.WebApi;
using CongaSupportModels.Products;
using CongaSupportModels.Setups;
using Xunit;

namespace CsTests.CongaSupportModels
{
  /// <summary>
  /// The support portal jobs through WebApiClient against the portal stand-in, which
  /// stubs/SupportPortal/start.sh starts on the port SUPPORT_PORTAL_PORT (5080 if unset).
  /// </summary>
  public class WebApiClientTests
  {
    private static readonly IDataClient client = new WebApiClient(
      $"http://127.0.0.1:{Environment.GetEnvironmentVariable("SUPPORT_PORTAL_PORT") ?? "5080"}/support/");

    private static readonly DiagramItemConverter converter = new DiagramItemConverter();

    [Fact]
    public void CustomerLoginGivesATokenOnlyForTheCustomersEmail()
    {
      Assert.False(string.IsNullOrWhiteSpace(client.CustomerLogin.GetCustomerToken(4711, "IT@muster-hotel.example")));
      Assert.Null(client.CustomerLogin.GetCustomerToken(4711, "verwaltung@beispiel-klinik.example"));
    }

    [Fact]
    public void CurrentNewsLeaveOutExpiredAndComingEntries()
    {
      Assert.Equal(new[] { "Lohn-Manager 12.4 erschienen", "Wartung des Support-Portals" },
        client.News.GetCurrentNews().Select(entry => entry.Title));
    }

    [Fact]
    public void SetupIsListedWithItsCheckAndDownloadsFromItsSourceUri()
    {
      var setup = client.Setups.GetSetups().Single(s => s.Name == "Lohn-Manager 12.4");

      Assert.Equal(CheckMethods.File, setup.CheckMethod);
      Assert.Equal("Öffentlich", setup.StateName);
      using (var web = new WebClient())
      {
        Assert.StartsWith("Setup file LohnManager-12.4-Setup", Encoding.UTF8.GetString(web.DownloadData(setup.SourceUri)));
      }
    }

    [Fact]
    public void SerialnumbersAreGivenOnlyForAValidToken()
    {
      var token = client.CustomerLogin.GetCustomerToken(4712, "verwaltung@beispiel-klinik.example");

      Assert.Equal(new[] { "21-4712-5-124-9" }, client.Serialnumbers.GetSerialnumbers(token).Select(number => number.Number));
      var refused = Assert.Throws<WebException>(() => client.Serialnumbers.GetSerialnumbers("unknown"));
      Assert.Equal(HttpStatusCode.Unauthorized, ((HttpWebResponse) refused.Response).StatusCode);
    }

    [Fact]
    public void StartDiagramItemLinksToTheDiagramOfAProduct()
    {
      var products = client.Products.GetCurrentProducts();
      // Each shape's Tag is text of the form ProductId;NextDiagram. The first shape whose tag
      // names a next diagram is the link that is followed.
      var link = ReadDiagram(client.Diagrams.GetStartDiagram()).Elements("Shape")
        .Select(shape => (DiagramItem) converter.FromString((string) shape.Attribute("Tag")))
        .First(item => item.NextDiagram != null);

      var page = ReadDiagram(client.Diagrams.GetDiagramById(link.NextDiagram.Value));

      // The linked page's root Tag names the product it describes, which must be the current
      // product called Lohn-Manager.
      var pageLinks = (DiagramItem) converter.FromString((string) page.Attribute("Tag"));
      Assert.Equal("Lohn-Manager", products.Single(product => product.Id == pageLinks.ProductId).Name);
    }

    [Fact]
    public void ProductDocumentIsListedAndItsDataRead()
    {
      var product = client.Products.GetCurrentProducts().Single(p => p.Name == "Zeiten-Manager");
      // Single demands exactly one document for this product. The listing omits File, while the
      // data route reads that file's bytes.
      var document = client.Documents.GetProductDocuments(product.Id).Single();

      Assert.Equal("Zeiten-Manager-Handbuch.txt", document.FileName);
      Assert.StartsWith("Handbuch Zeiten-Manager", Encoding.UTF8.GetString(client.Documents.GetDocumentData(document.Id)));
    }

    private static XElement ReadDiagram(Diagram diagram)
    {
      // Diagram.Data holds the bytes of the stored XML file, so it loads straight from a memory
      // stream.
      return XDocument.Load(new MemoryStream(diagram.Data)).Root;
    }
  }
}
