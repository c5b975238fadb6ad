/*
 * A collection that creates its backing list only on the first Add, so an instance that is never
 * added to holds no list. Count, Contains, CopyTo, Remove, Clear and enumeration all treat a
 * missing list as empty. Each Add stores the item and then hands it to the OnAdded callback.
 */
namespace GarbeNix.Common.Collections.Generic
{
   using System;
   using System.Collections.Generic;
   using System.Linq;

   using GarbeNix.Common.Helper;

   public class LazyCollection<T> : System.Collections.Generic.ICollection<T> where T : class
   {
      /// <summary>
      /// When false, Add throws ArgumentNullException for a null item before any list is created.
      /// </summary>
      private readonly bool _allowNull;

      /// <summary>
      /// Accepts null items by default.
      /// </summary>
      public LazyCollection() : this(true)
      {
      }

      public LazyCollection(bool allowNull)
      {
         _allowNull = allowNull;
      }

      public int Count
      {
         get
         {
            if (this._list == null)
            {
               return 0;
            }

            return this._list.Count;
         }
      }

      public bool IsReadOnly
      {
         get
         {
            return false;
         }
      }

      private List<T> _list;

      public System.Action<T> OnAdded
      {
         get
         {
            return this._onAdded;
         }
         set
         {
            this._onAdded = value;
         }
      }

      private Action<T> _onAdded;

      public void Add(T item)
      {
         if (!_allowNull && item == null)
         {
            throw new ArgumentNullException("item");
         }

         // Add is the only place the list is allocated; Clear empties an existing list but keeps
         // it.
         if (this._list == null)
         {
            this._list = new List<T>();
         }

         _list.Add(item);

         // Runs after the item is stored, so the callback can already find it in the collection.
         _onAdded.Raise(item);
      }

      public void Clear()
      {
         if (this._list != null)
         {
            this._list.Clear();
         }
      }

      public Boolean Contains(T item)
      {
         return this._list != null && this._list.Contains(item);
      }

      public void CopyTo(T[] array, Int32 arrayIndex)
      {
         if (this._list != null)
         {
            this._list.CopyTo(array, arrayIndex);
         }
      }

      public IEnumerator<T> GetEnumerator()
      {
         if (_list == null)
         {
            // Yields nothing without allocating a list just to enumerate it.
            return Enumerable.Empty<T>().GetEnumerator();
         }

         return this._list.GetEnumerator();
      }

      System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
      {
         return this.GetEnumerator();
      }

      public Boolean Remove(T item)
      {
         return this._list != null && this._list.Remove(item);
      }
   }
}
