/*
 * Resolves the downloads folder: it uses the path from the service options, creates that folder if
 * the path is set but missing, and otherwise falls back to the Windows Downloads known folder.
 * Creation errors go to the exception handler instead of being thrown.
 */
using System;
using System.IO;
using ViewModels.Services;
using ViewModels.Services.ProductAssistant;

namespace Produktassistent
{
    public static class Helpers
    {
        public static string GetDownloadsFolder(IProductAssistantServices services)
        {
            var folder = services.Options?.GetDownloadsFolder();

            if (string.IsNullOrWhiteSpace(folder) == false && Directory.Exists(folder) == false)
            {
                TryCreateDownloadsFolder(folder, services);
            }

            // Checked again because creation may have failed, so a null, whitespace-only or
            // uncreatable path all end at the known folder.
            if (string.IsNullOrWhiteSpace(folder) || Directory.Exists(folder) == false)
            {
                folder = new Syroot.Windows.IO.KnownFolder(Syroot.Windows.IO.KnownFolderType.Downloads).Path;
            }

            return folder;
        }

        private static void TryCreateDownloadsFolder(string folder, IProductAssistantServices services)
        {
            try
            {
                Directory.CreateDirectory(folder);
            }
            catch (Exception exception)
            {
                // If no exception handler is available, the error is dropped silently.
                services.GetExceptionHandler()?.HandleException(services.GetLocalizationService()?.ErrorCreatingDownloadsFolder, exception, nameof(TryCreateDownloadsFolder));
            }
        }
    }
}
