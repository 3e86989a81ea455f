using System;
using System.Collections.Generic;

namespace AgilityIntercommunication.Utility
{
    /// <summary>
    /// Represents a collection of keys and values (Dictionary) with an event when add new key,
    /// indicating that was added a new shared variable
    /// </summary>
    /// <typeparam name="TKey">The type of the keys in the dictionary.</typeparam>
    /// <typeparam name="TValue">The type of the values in the dictionary.</typeparam>
    public class AgilityVarDictionary<TKey, TValue> : Dictionary<TKey, TValue>
    {
        /// <summary>
        /// Event that fire when add a new key, indicating that was a
        /// new agilityvariable added.
        /// </summary>
        public event EventHandler OnAddKey;

        /// <summary>
        /// Adds the specified key and value to the dictionary.
        /// </summary>
        /// <param name="key">The key of the element to add.</param>
        /// <param name="value">The value of the element to add. The value can be null for reference types.</param>
        public new void Add(TKey key, TValue value)
        {
            base.Add(key, value);
            OnAddKey?.Invoke(this, EventArgs.Empty);
        }
    }
}
