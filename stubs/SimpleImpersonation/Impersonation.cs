// Stand-in for the SimpleImpersonation package (not served): a plain stand-in that does not log
// on as another user; RunAsUser runs the action as the current user.
using System;

namespace SimpleImpersonation
{
    public enum LogonType { Interactive = 2, Network = 3, Batch = 4, Service = 5, NetworkCleartext = 8, NewCredentials = 9 }

    public sealed class UserCredentials
    {
        public UserCredentials(string username, string password) { Username = username; Password = password; }
        public UserCredentials(string domain, string username, string password) : this(username, password) { Domain = domain; }
        public string Domain { get; }
        public string Username { get; }
        public string Password { get; }
    }

    public static class Impersonation
    {
        public static void RunAsUser(UserCredentials credentials, LogonType logonType, Action action) => action();

        public static T RunAsUser<T>(UserCredentials credentials, LogonType logonType, Func<T> function) => function();
    }
}
