/*
 * A Dictionary whose private Changed event is raised only by AddAndNotify; handlers attach through
 * AddChangedHandler and RemoveChangedHandler.
 */
using System;
using System.Collections.Generic;

public sealed class ObservableDictionary<TKey, TValue> : Dictionary<TKey, TValue>
{
    private event EventHandler Changed;

    public ObservableDictionary()
    {
    }

    public void AddChangedHandler(EventHandler handler)
    {
        Changed += handler;
    }

    public void RemoveChangedHandler(EventHandler handler)
    {
        Changed -= handler;
    }

    public void AddAndNotify(TKey key, TValue value)
    {
        // Inherited Add, Remove and indexer writes raise nothing.
        base.Add(key, value);
        Changed?.Invoke(this, EventArgs.Empty);
    }
}
