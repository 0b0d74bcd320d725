using System.Security.Principal;

namespace WinFormsHelpers
{
    /// <summary>
    /// Questions about the rights the program runs with.
    /// </summary>
    public static class UAC
    {
        public enum EFileStatus
        {
            GeneralError
        }

        public static bool IsRunningAsAdmin()
        {
            return new WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator);
        }

        /// <summary>
        /// Whether the current user may act as administrator.
        /// </summary>
        public static bool CanElevateToAdmin()
        {
            return IsRunningAsAdmin();
        }
    }
}
