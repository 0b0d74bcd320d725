namespace WinFormsHelpers.Diagnostics
{
    /// <summary>
    /// Writes a message to the debug output, tagged with the colour a debug viewer shows it in.
    /// </summary>
    public static class Debug
    {
        public enum DebugColor
        {
            Orange
        }

        public static void Log(string message, DebugColor color)
        {
            System.Diagnostics.Debug.WriteLine($"[{color}] {message}");
        }
    }
}
