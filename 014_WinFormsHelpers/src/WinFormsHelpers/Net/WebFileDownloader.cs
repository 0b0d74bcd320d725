/*
 * Downloads one URL into a local file in a single blocking call and raises events at each stage so
 * that a caller can show progress. With usePing the domain is pinged first, and a failed ping ends
 * the whole call as a failed download. On success the events come in this order: PingingDomain,
 * PingingDomainOK, FileDownloadSizeObtained, AmountDownloadedChanged once per chunk, and then
 * FileDownloadComplete. Handlers run on the calling thread inside the try block, so an exception
 * thrown by a handler is reported like a failed download.
 */
using System;
using System.IO;
using System.Net;
using System.Net.NetworkInformation;

namespace WinFormsHelpers
{
    /// <summary>
    /// Downloads a file and reports its size, the progress and the outcome through events;
    /// optionally pings a domain first.
    /// </summary>
    public class WebFileDownloader
    {
        public delegate void FileDownloadSizeObtainedHandler(long fileSize);
        public delegate void AmountDownloadedChangedHandler(long newProgress);
        public delegate void FileDownloadCompleteHandler();
        public delegate void FileDownloadFailedHandler(Exception ex);
        public delegate void PingingDomainHandler(string domain, int timeOut);
        public delegate void PingingDomainFailedHandler(string domain, int timeOut, Exception ex);

        public event FileDownloadSizeObtainedHandler FileDownloadSizeObtained;
        public event AmountDownloadedChangedHandler AmountDownloadedChanged;
        public event FileDownloadCompleteHandler FileDownloadComplete;
        public event FileDownloadFailedHandler FileDownloadFailed;
        public event PingingDomainHandler PingingDomain;
        /// <summary>
        /// PingingDomainOK reuses the PingingDomainHandler signature; there is no separate delegate
        /// for it.
        /// </summary>
        public event PingingDomainHandler PingingDomainOK;
        public event PingingDomainFailedHandler PingingDomainFailed;

        /// <summary>
        /// Set at the start of each call and kept after it ends, so handlers can read which URL
        /// they are reporting on.
        /// </summary>
        public string CurrentUrl { get; private set; }

        /// <summary>
        /// Returns true when the file was written to target; otherwise ex holds the reason.
        /// </summary>
        public bool DownloadFileWithProgress(string url, string target, bool usePing, string domain, int timeOut, out Exception ex)
        {
            ex = null;
            CurrentUrl = url;
            try
            {
                if (usePing)
                {
                    PingingDomain?.Invoke(domain, timeOut);
                    try
                    {
                        var reply = new Ping().Send(domain, timeOut);
                        // A reply that is not Success is turned into a PingException, so it takes
                        // the same catch path as an error thrown by Send.
                        if (reply.Status != IPStatus.Success)
                            throw new PingException($"{domain}: {reply.Status}");
                    }
                    catch (Exception pingEx)
                    {
                        PingingDomainFailed?.Invoke(domain, timeOut, pingEx);
                        // Rethrows, so the outer catch stores the exception in ex and also raises
                        // FileDownloadFailed; a failed ping therefore raises both failure events.
                        throw;
                    }
                    PingingDomainOK?.Invoke(domain, timeOut);
                }

                var request = WebRequest.Create(url);
                // File.Create replaces any existing file at target before the first byte is read.
                using (var response = request.GetResponse())
                using (var source = response.GetResponseStream())
                using (var file = File.Create(target))
                {
                    // For an HTTP response the ContentLength is -1 when the server sends no
                    // length, and handlers then get -1 instead of a size.
                    FileDownloadSizeObtained?.Invoke(response.ContentLength);
                    var buffer = new byte[8192];
                    long done = 0;
                    int read;
                    while ((read = source.Read(buffer, 0, buffer.Length)) > 0)
                    {
                        file.Write(buffer, 0, read);
                        done += read;
                        // Reports the running total and not the size of the chunk. For example, a
                        // 20000-byte file read in full 8192-byte chunks would report 8192, then
                        // 16384, then 20000.
                        AmountDownloadedChanged?.Invoke(done);
                    }
                }
                // Raised only after the using block has closed the file, so the whole file is on
                // disk when handlers run.
                FileDownloadComplete?.Invoke();
                return true;
            }
            catch (Exception e)
            {
                ex = e;
                FileDownloadFailed?.Invoke(e);
                return false;
            }
        }

        /// <summary>
        /// Formats a byte count as B, KB, MB or GB with up to two decimals.
        /// </summary>
        public static string FormatFileSize(long size)
        {
            string[] units = { "B", "KB", "MB", "GB" };
            double value = size;
            int unit = 0;
            // Divides by 1024 until the value is below 1024 or GB is reached. For example, 1536000
            // becomes 1500 and then about 1.46, giving "1.46 MB". A terabyte stays in GB as "1024
            // GB", and negative sizes skip the loop and show in B.
            while (value >= 1024 && unit < units.Length - 1)
            {
                value /= 1024;
                unit++;
            }
            // The format 0.## drops trailing zeros, so 1024 gives "1 KB" and 1536 gives "1.5 KB".
            return $"{value:0.##} {units[unit]}";
        }
    }
}
