using System;

/// <summary>
/// Provides useful extension methods to System.Guid.
/// </summary>
public static class GuidExtensions
{
    /// <summary>
    /// Returns a nullable Guid.
    /// </summary>
    /// <returns>Nullable Guid.</returns>
    public static Guid? GetNullGuid()
    {
        // Returns a Guid? with no value.
        return null;
    }
}
