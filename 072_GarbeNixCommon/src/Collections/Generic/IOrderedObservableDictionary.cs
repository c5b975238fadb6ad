using System;
using System.Collections.Generic;
using System.Collections.Specialized;

namespace GarbeNix.Common.Collections.Generic
{
    /// <summary>
    /// A dictionary that keeps its pairs in order and reports its changes.
    /// </summary>
    public interface IOrderedObservableDictionary<TKey, TValue> : IDictionary<TKey, TValue>, IOrderedDictionary, INotifyCollectionChanged, IDisposable
    {
        event EventHandler<NotifyKeyedCollectionChangedEventArgs<TKey, TValue>> KeyedCollectionChanged;

        new IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator();
    }
}
