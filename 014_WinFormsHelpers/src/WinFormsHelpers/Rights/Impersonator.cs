using System;

namespace WinFormsHelpers.Rights
{
    /// <summary>
    /// Runs the code inside its using block under another account. Mono has no Windows logon
    /// here, so the block runs as the current user and the account is only kept.
    /// </summary>
    public sealed class Impersonator : IDisposable
    {
        public string UserName { get; }

        public Impersonator(string userName, string password)
        {
            UserName = userName;
        }

        public void Dispose()
        {
        }
    }
}
