using System;
using System.Collections.Generic;
using System.Linq;

public static class IListExtensions
{
    /// <summary>
    /// Extension method that adds an item to a list if it is not already present.
    /// </summary>
    /// <typeparam name="T">List type</typeparam>
    /// <param name="list">The list to add the item to. If list is null then no action is performed.</param>
    /// <param name="item">The item to add. If item is null then no action is performed.</param>
    public static void AddIfNotAlreadyIncluded<T>(this IList<T> list, T item)
    {
        // Null items are never added, so the list cannot gain a null through this method.
        if ((list == null) || (item == null))
        {
            return;
        }

        // Contains uses the list's equality, so this is a linear scan for each item.
        if (!list.Contains(item))
        {
            list.Add(item);
        }
    }

    /// <summary>
    /// Extension method that adds a range of items to a list if they are not already present.
    /// </summary>
    /// <typeparam name="T">List type</typeparam>
    /// <param name="list">The list to add items to. If list is null then no action is performed.</param>
    /// <param name="items">The items to add. If items is null then no action is performed.</param>
    public static void AddRangeIfNotAlreadyIncluded<T>(this IList<T> list, IEnumerable<T> items)
    {
        if ((list == null) || (items == null))
        {
            return;
        }

        // Duplicates inside items are added only once, because each added item is seen by the next
        // Contains check.
        foreach (var item in items)
        {
            IListExtensions.AddIfNotAlreadyIncluded(list, item);
        }
    }
}
