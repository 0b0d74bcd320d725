// Stand-in for the licence server, which can't be had here: the licence-file download
// (download/files/GLSysUse.Liz) and the push list (download/files/Push.xml). It always refuses:
// every request gets 403 Forbidden, so no licence file and no push list ever comes from it.
// Listens on http://127.0.0.1:<port>/ (first argument, default 5090) until it is stopped.
using System;
using System.Net;
using System.Text;

namespace LicenseServer
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            var port = args.Length > 0 ? int.Parse(args[0]) : 5090;
            var listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            Console.WriteLine($"Licence server stand-in on http://127.0.0.1:{port}/ refuses every request.");
            while (true)
            {
                var context = listener.GetContext();
                var body = Encoding.UTF8.GetBytes($"Keine Lizenz: {context.Request.Url.AbsolutePath} wird nicht ausgeliefert.");
                context.Response.StatusCode = (int)HttpStatusCode.Forbidden;
                context.Response.ContentType = "text/plain; charset=utf-8";
                context.Response.OutputStream.Write(body, 0, body.Length);
                context.Response.Close();
            }
        }
    }
}
