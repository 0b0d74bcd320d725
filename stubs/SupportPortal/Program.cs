// Stand-in for the support portal web API, which can't be had here. It is not the portal: it
// answers the calls of CongaSupportDataClients' WebApiClient on http://127.0.0.1:PORT/support/
// from the files of its data folder (customers, news, setups with their files, serial numbers,
// products, diagrams and documents with their content). Start: start.sh beside this file.
// A diagram's Data is the bytes of its file in Data/diagrams, the XML that the DiagramControl
// stand-in's LoadDocument reads: a root <Diagram Tag TagType> holding <Shape Content X Y Width
// Height Tag TagType/> and <Connector BeginItem EndItem/> (0-based shape numbers); each Tag is
// the text of DiagramItemConverter, "ProductId;NextDiagram" with the empty Guid for none.
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace SupportPortal
{
  public static class Program
  {
    private const string Root = "/support/";

    private static string dataFolder;

    /// <summary>
    /// The customer id of each token issued since the start.
    /// </summary>
    private static readonly ConcurrentDictionary<string, int> tokens = new ConcurrentDictionary<string, int>();

    /// <summary>
    /// Arguments: the port (5080 if none) and the data folder (Data in the current folder if none).
    /// </summary>
    public static void Main(string[] args)
    {
      var port = args.Length > 0 ? int.Parse(args[0]) : 5080;
      dataFolder = Path.GetFullPath(args.Length > 1 ? args[1] : "Data");

      var listener = new HttpListener();
      listener.Prefixes.Add($"http://127.0.0.1:{port}{Root}");
      listener.Start();
      Console.WriteLine($"Support portal stand-in on http://127.0.0.1:{port}{Root} from {dataFolder}");

      while (true)
      {
        var context = listener.GetContext();
        Task.Run(() => Answer(context));
      }
    }

    private static void Answer(HttpListenerContext context)
    {
      var response = context.Response;
      try
      {
        var answer = Route(context.Request);
        var bytes = answer as byte[] ?? Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(answer));
        response.ContentType = answer is byte[] ? "application/octet-stream" : "application/json; charset=utf-8";
        response.ContentLength64 = bytes.Length;
        response.OutputStream.Write(bytes, 0, bytes.Length);
      }
      catch (Exception exception)
      {
        response.StatusCode = (exception as StatusException)?.StatusCode
          ?? (exception is IOException || exception is FormatException ? 404 : 500);
        Console.WriteLine($"{context.Request.Url}: {response.StatusCode} {exception.Message}");
      }
      finally
      {
        response.Close();
      }
    }

    /// <summary>
    /// Gives a JSON value for the asked path, or the bytes of a file.
    /// </summary>
    private static object Route(HttpListenerRequest request)
    {
      var path = Uri.UnescapeDataString(request.Url.AbsolutePath).Substring(Root.Length);
      var parts = path.Split('/');

      switch (parts[0])
      {
        case "customers" when parts.Length == 3 && parts[2] == "token":
          return GetCustomerToken(int.Parse(parts[1]), request.QueryString["email"]);
        case "news" when path == "news/current":
          return new JArray(Read("news.json").Where(entry => IsVisible(entry)));
        case "setups" when parts.Length == 1:
          return GetSetups(new Uri(request.Url, Root));
        case "serialnumbers" when parts.Length == 1:
          return GetSerialnumbers(request.Headers["Authorization"]);
        case "products" when path == "products/current":
          return Read("products.json");
        case "products" when parts.Length == 3 && parts[2] == "documents":
          return new JArray(Read("documents.json").Where(document => IsId(document["ProductId"], parts[1]))
            .Select(document => Without(document, "File")));
        case "diagrams" when parts.Length == 2:
          return GetDiagram(diagram => parts[1] == "start" ? (bool) diagram["IsStartDiagram"] : IsId(diagram["Id"], parts[1]));
        case "documents" when parts.Length == 3 && parts[2] == "data":
          return ReadFile(Find("documents.json", document => IsId(document["Id"], parts[1])));
        case "files":
          return File.ReadAllBytes(Path.Combine(dataFolder, path));
        default:
          throw new StatusException(404);
      }
    }

    /// <summary>
    /// Issues a new token when the customer id is known with that e-mail, else gives null.
    /// </summary>
    private static string GetCustomerToken(int customerId, string email)
    {
      var known = Read("customers.json").Any(customer => (int) customer["Id"] == customerId
        && string.Equals((string) customer["Email"], email, StringComparison.OrdinalIgnoreCase));
      if (!known)
      {
        return null;
      }

      var token = Guid.NewGuid().ToString("N");
      tokens[token] = customerId;
      return token;
    }

    /// <summary>
    /// Answers only a token that this portal issued, with its customer's serial numbers.
    /// </summary>
    private static JArray GetSerialnumbers(string authorization)
    {
      const string scheme = "Bearer ";
      if (authorization == null || !authorization.StartsWith(scheme)
        || !tokens.TryGetValue(authorization.Substring(scheme.Length), out var customerId))
      {
        throw new StatusException(401);
      }

      return new JArray(Read("serialnumbers.json").Where(number => (int) number["CustomerId"] == customerId)
        .Select(number => Without(number, "CustomerId")));
    }

    /// <summary>
    /// The setups, whose files' paths in the data folder become download addresses of this portal.
    /// </summary>
    private static JArray GetSetups(Uri rootUri)
    {
      var setups = Read("setups.json");
      foreach (var setup in setups.Where(setup => (string) setup["SourceUri"] != null))
      {
        setup["SourceUri"] = new Uri(rootUri, (string) setup["SourceUri"]).ToString();
      }
      return setups;
    }

    /// <summary>
    /// The first diagram that fits, with its file's bytes as Data.
    /// </summary>
    private static JObject GetDiagram(Func<JToken, bool> fits)
    {
      var diagram = Find("diagrams.json", fits);
      var answer = Without(diagram, "File");
      answer["Data"] = ReadFile(diagram);
      return answer;
    }

    private static bool IsVisible(JToken entry)
    {
      var now = DateTime.Now;
      var until = (DateTime?) entry["VisibleUntil"];
      return (DateTime) entry["VisibleFrom"] <= now && (until == null || now <= until);
    }

    private static bool IsId(JToken value, string id)
    {
      return Guid.Parse((string) value) == Guid.Parse(id);
    }

    private static JObject Without(JToken item, string name)
    {
      var copy = (JObject) item.DeepClone();
      copy.Remove(name);
      return copy;
    }

    private static JArray Read(string fileName)
    {
      return JArray.Parse(File.ReadAllText(Path.Combine(dataFolder, fileName), Encoding.UTF8));
    }

    private static JToken Find(string fileName, Func<JToken, bool> fits)
    {
      return Read(fileName).FirstOrDefault(fits) ?? throw new StatusException(404);
    }

    /// <summary>
    /// The content of the file that an item names in File, relative to the data folder.
    /// </summary>
    private static byte[] ReadFile(JToken item)
    {
      return File.ReadAllBytes(Path.Combine(dataFolder, (string) item["File"]));
    }

    private class StatusException : Exception
    {
      public StatusException(int statusCode)
        : base("HTTP " + statusCode)
      {
        StatusCode = statusCode;
      }

      public int StatusCode { get; }
    }
  }
}
