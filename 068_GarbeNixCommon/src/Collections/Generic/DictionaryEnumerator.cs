/*
 * Exposes a typed key/value sequence through the non-generic IDictionaryEnumerator interface. Each
 * member forwards to one inner enumerator taken at construction, so Current, Entry, Key and Value
 * read its current pair and follow its MoveNext.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace GarbeNix.Common.Collections.Generic
{
	internal sealed class DictionaryEnumerator<TKey, TValue> :
		IDictionaryEnumerator, IDisposable
	{
		private readonly IEnumerator<KeyValuePair<TKey, TValue>> _impl;

		public DictionaryEnumerator(IEnumerable<KeyValuePair<TKey, TValue>> value)
		{
			if (value == null) { throw new ArgumentNullException("value"); }
			_impl = value.GetEnumerator();
		}

		#region IDictionaryEnumerator Members

		public object Current
		{
			get { return Entry; }
		}

		public DictionaryEntry Entry {
			get
			{
				KeyValuePair<TKey, TValue> current = _impl.Current;
				// Builds a new DictionaryEntry on each call, boxing value-type keys and values.
				return new DictionaryEntry(current.Key, current.Value);
			}
		}

		public object Key
		{
			get { return _impl.Current.Key; }
		}

		public object Value
		{
			get { return _impl.Current.Value; }
		}

		public void Dispose()
		{
			_impl.Dispose();
		}

		public bool MoveNext()
		{
			return _impl.MoveNext();
		}

		public void Reset()
		{
			_impl.Reset();
		}

		#endregion
	}
}
