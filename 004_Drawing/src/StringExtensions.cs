using System.Linq;

/// <summary>
/// Provides useful extension methods for strings.
/// </summary>
public static class StringExtensions
{
    /// <summary>
    /// Return as string, all upper letters.
    /// </summary>
    /// <param name="name">Any string.</param>
    /// <param name="length">Character count to return.</param>
    /// <returns>string.</returns>
    public static string TruncateToShortname(this string name, int length = 3)
    {
        // The null check is redundant, because IsNullOrWhiteSpace already returns true for null.
        if ((name == null) || string.IsNullOrWhiteSpace(name))
        {
            return string.Empty;
        }

        // Only uppercase letters are kept, so "Max von Berg" gives "MB". A name with no uppercase
        // letters gives an empty string.
        var initials = new string(name.Trim().Where(c => char.IsUpper(c)).ToArray());
        // A length below zero clamps to zero, and a length above the initials count returns all
        // the initials.
        return initials.Substring(0, System.Math.Max(0, System.Math.Min(initials.Length, length)));
    }
}
