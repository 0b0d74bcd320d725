using System;
using System.Collections.Generic;
using System.Linq;

/// <summary>
/// Provides useful extension methods to IEnumerables.
/// </summary>
public static class IEnumerableExtensions
{
    public static bool TryGetValue<T>(this IEnumerable<T> enumerable, Func<T, bool> predicate, out T val)
    {
        // Count() enumerates the whole sequence once before FirstOrDefault enumerates it again.
        if (enumerable == null || enumerable.Count() == 0)
        {
            val = default(T);
            return false;
        }

        val = enumerable.FirstOrDefault(predicate);
        // A match that equals default(T) is reported as not found. For value types this is never
        // null, so the result is true whenever the sequence is non-empty, even with no match.
        return val != null;
    }
}
