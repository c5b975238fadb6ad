using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility {

   /// <summary>
   /// A custom keyed item collection for ribbon items.
   /// </summary>
   /// <typeparam name="T">The type of the item being stored.</typeparam>
   public class RibbonItemCollection<T> : IRibbonItemCollection<T> where T : IRibbonItem {

      /// <summary>
      /// Items are keyed by their Key, so two items with the same key can never be stored together.
      /// Enumeration follows the Dictionary, whose order is not guaranteed to match insertion
      /// order.
      /// </summary>
      private readonly Dictionary<string, T> _store = new Dictionary<string, T>();

      /// <summary>
      /// Initializes a new instance of <see cref="RibbonItemCollection{T}"/>
      /// </summary>
      public RibbonItemCollection() {}

      /// <summary>
      /// Initializes a new instance of <see cref="RibbonItemCollection{T}"/>
      /// </summary>
      /// <param name="items">A collection of items to add to the 
      /// <see cref="RibbonItemCollection{T}"/></param>
      public RibbonItemCollection(IEnumerable<T> items) {
         // A null sequence gives an empty collection instead of throwing, so callers may pass null
         // for any item list.
         if (items != null) {
            // Every item goes through Add. A duplicate key therefore throws ArgumentException
            // partway through construction.
            items.Each(Add);
         }
      }

      #region Implementation of IRibbonItemCollection<T>
      /// <summary>
      /// Gets the number of items in the collection.
      /// </summary>
      public int Count {
         get { return _store.Count; }
      }

      /// <summary>
      /// Gets a value indicating whether this
      /// <see cref="System.Collections.Generic.ICollection{T}"/> instance
      /// is read-only.
      /// </summary>
      /// <value>
      /// 	<c>true</c> if this instance is read-only; otherwise, <c>false</c>.
      /// </value>
      public bool IsReadOnly {
         get { return false; }
      }

      /// <summary>
      /// Gets the T with the specified key.
      /// </summary>
      public T this[string key] {
         // An unknown key throws KeyNotFoundException. There is no setter, so contents change only
         // through Add, Remove and Clear.
         get { return _store[key]; }
      }

      /// <summary>
      /// Adds the specified item to the collection.
      /// </summary>
      /// <param name="item">The item.</param>
      public void Add(T item) {
         // A duplicate key throws ArgumentException, and a null item fails when its Key is read.
         _store.Add(item.Key, item);
      }

      /// <summary>
      /// Clears the collection.
      /// </summary>
      public void Clear() {
         _store.Clear();
      }

      /// <summary>
      /// Determines whether the collection contains a specific value.
      /// </summary>
      /// <returns>
      /// true if item is found in the collection; otherwise, false.
      /// </returns>
      /// <param name="item">The value to locate in the collection.</param>
      public bool Contains(T item) {
         // Matching is by key only, so a different instance with the same key counts as contained.
         return (_store.ContainsKey(item.Key));
      }

      /// <summary>
      /// Copies the elements of the collection to an
      /// <see cref="T:System.Array"/>,
      /// starting at a particular <see cref="T:System.Array"/> index.
      /// </summary>
      /// <param name="array">The one-dimensional
      /// <see cref="T:System.Array"/> that is the destination of the elements
      /// copied from collection. 
      /// The <see cref="T:System.Array"/> must have zero-based indexing.</param>
      /// <param name="arrayIndex">The zero-based index in array at which copying
      /// begins.</param>
      public void CopyTo(T[] array, int arrayIndex) {
         // The array must have Count free slots from arrayIndex. For example, 3 items copied at
         // index 2 need a length of at least 5; otherwise IndexOutOfRangeException is thrown after
         // a partial copy.
         _store.Values.Each(x => array[arrayIndex++] = x);
      }

      /// <summary>
      /// Returns an enumerator that iterates through the collection.
      /// </summary>
      /// <returns>
      /// A <see cref="T:System.Collections.Generic.IEnumerator`1"/>
      /// that can be used to iterate through the collection.
      /// </returns>
      public IEnumerator<T> GetEnumerator() {
         return _store.Values.GetEnumerator();
      }

      /// <summary>
      /// Returns an enumerator that iterates through a collection.
      /// </summary>
      /// <returns>
      /// An <see cref="T:System.Collections.IEnumerator"/>
      /// object that can be used to iterate through the collection.
      /// </returns>
      /// <remarks>This is done to ensure that WPF binding knows how to enumerate
      /// the inner collection.</remarks>
      IEnumerator IEnumerable.GetEnumerator() {
         return _store.Values.GetEnumerator();
      }

      /// <summary>
      /// Removes the specified item.
      /// </summary>
      /// <param name="item">The item to remove.</param>
      /// <returns>
      /// true if item was successfully removed from the collection; 
      /// otherwise, false. 
      /// This method also returns false if
      /// item is not found in the original collection.
      /// </returns>
      public bool Remove(T item) {
         // Removes whatever item holds this key, even if it is a different instance from the one
         // passed.
         return _store.Remove(item.Key);
      }
      #endregion
   }
}
