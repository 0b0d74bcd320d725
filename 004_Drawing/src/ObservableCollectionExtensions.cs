using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

public static class ObservableCollectionExtensions
{
    /// <summary>
    ///     Insert a sorted item via comparer.
    ///     if item already is in the list - no it is will not be replaced (even if it is not equal but equal via comparer)
    /// </summary>
    public static void InsertSorted<T>(this ObservableCollection<T> collection, T value, IComparer<T> comparer)
    {
        // Value goes before the first element that compares greater, so among equal elements it
        // lands after them. This keeps insertion order stable. The list is assumed to be already
        // sorted by the same comparer.
        for (var i = 0; i < collection.Count; i++)
        {
            if (comparer.Compare(value, collection[i]) >= 0)
            {
                continue;
            }

            collection.Insert(i, value);
            return;
        }

        collection.Add(value);
    }

    public static void Sort<T>(this ObservableCollection<T> collection, Func<T, object> keySelector)
    {
        // OrderBy is stable. The Move calls raise change notifications instead of a single reset.
        var sortedOrder = collection.OrderBy(keySelector).ToList();
        for (var i = 0; i < sortedOrder.Count(); i++)
        {
            // IndexOf finds the first equal element, so duplicate equal items can be placed
            // wrongly.
            collection.Move(collection.IndexOf(sortedOrder[i]), i);
        }
    }

    public static void Sort<T>(this ObservableCollection<T> collection, Func<IList<T>> getOrderedList)
    {
        var sortedOrder = getOrderedList();

        // Items in the list that are missing from the collection make IndexOf return -1, and Move
        // then throws.
        for (var i = 0; i < sortedOrder.Count(); i++)
        {
            collection.Move(collection.IndexOf(sortedOrder[i]), i);
        }
    }
}
