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
        // Count() enumerates the whole sequence once before the loop enumerates it again.
        if (enumerable == null || enumerable.Count() == 0)
        {
            val = default(T);
            return false;
        }

        foreach (T item in enumerable)
        {
            if (predicate(item))
            {
                val = item;
                return true;
            }
        }

        // No element matched the predicate.
        val = default(T);
        return false;
    }
}
