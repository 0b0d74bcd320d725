/*
 * Shows a message in a modal information box with one OK button and returns once the user closes
 * it.
 */
using System.Windows.Forms;
using ViewModels.Services;

namespace Produktassistent.Services
{
    public class NotificationService : IUserNotificationService
    {
        public void ShowNotification(string message, string title)
        {
            MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
    }
}
