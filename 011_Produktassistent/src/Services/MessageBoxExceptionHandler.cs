/*
 * Shows exceptions to the user as modal error boxes titled with the given title. A
 * FileNotFoundException gets a short message naming the missing file. Any other exception shows
 * the calling member's name followed by the text that Exceptions.GetCompleteMessage builds.
 */
using Lorvator;
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ViewModels.Services;

namespace Produktassistent.Services
{
    public class MessageBoxExceptionHandler : IExceptionHandler
    {
        public void HandleException(string title, Exception ex, [CallerMemberName]string callMethod = null)
        {
            // The exact type is compared, so an exception derived from FileNotFoundException takes
            // the general branch below.
            if (ex.GetType() == typeof(FileNotFoundException))
            {
                MessageBox.Show("Die Datei:" + ((FileNotFoundException)ex).FileName + " konnte nicht gefunden werden.", title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            MessageBox.Show("Fehler in der Funktion/Method: " + callMethod + Environment.NewLine + Exceptions.GetCompleteMessage(ex), title, MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        public void HandleException(string ex)
        {
            // Wraps plain text in an Exception with an empty title, and passes a fixed caller name
            // because CallerMemberName would not supply one here.
            HandleException(string.Empty, new System.Exception(ex), "HandleException");
        }
    }
}
