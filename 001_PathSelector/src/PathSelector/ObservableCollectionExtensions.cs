namespace PathSelector
{
    using System.Collections.Generic;
    using System.Collections.ObjectModel;

    internal static class ObservableCollectionExtensions
    {
        /// <summary>
        /// Adds the items one by one, in their order.
        /// </summary>
        internal static void AddRange<T>(this ObservableCollection<T> collection, IEnumerable<T> items)
        {
            foreach (var item in items)
                collection.Add(item);
        }
    }
}
