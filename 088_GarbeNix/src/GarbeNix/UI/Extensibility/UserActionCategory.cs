using System;
using System.Collections;
using System.Collections.Generic;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility {

   /// <summary>
   /// A class representing a collection of user actions.
   /// </summary>
   public class UserActionCategory : IUserActionCategory, IEnumerable<IUserAction> {

      private readonly List<IUserAction> _items;

      /// <summary>
      /// Initializes a new instance of <see cref="UserActionCategory"/>
      /// </summary>
      /// <param name="name">The name of the category.</param>
      /// <param name="description">The description of the category.</param>
      public UserActionCategory(string name, string description) {
         // An empty string is rejected as well as null, and both cases throw
         // ArgumentNullException. The same rule applies to description.
         if (string.IsNullOrEmpty(name)) {
            throw new ArgumentNullException("name");
         }
         if (string.IsNullOrEmpty(description)) {
            throw new ArgumentNullException("description");
         }
         Description = description;
         Name = name;
         _items = new List<IUserAction>();
      }

      #region Implementation of IUserActionCategory
      /// <summary>
      /// Gets the user actions contained in the category.
      /// </summary>
      public IEnumerable<IUserAction> Actions {
         // Returns the list itself, not a copy. Later Add calls therefore show through references
         // already handed out, and adding while another caller enumerates throws
         // InvalidOperationException.
         get { return _items; }
      }

      /// <summary>
      /// Gets the description of the category.
      /// </summary>
      public string Description { get; private set; }

      /// <summary>
      /// Gets the name of the category.
      /// </summary>
      public string Name { get; private set; }

      /// <summary>
      /// Adds the specified action to the collection.
      /// </summary>
      /// <param name="action">The action.</param>
      public void Add(IUserAction action) {
         if (action == null) {
            throw new ArgumentNullException("action");
         }
         // There is no duplicate check, so adding the same action twice lists it twice.
         _items.Add(action);
         // CategoryName is overwritten on every Add. An action added to two categories appears in
         // both lists but carries only the last category's name.
         action.CategoryName = Name;
      }

      /// <summary>
      /// Returns an enumerator that iterates through the collection.
      /// </summary>
      /// <returns>
      /// A <see cref="T:System.Collections.Generic.IEnumerator`1"/>
      /// that can be used to iterate through the collection.
      /// </returns>
      public IEnumerator<IUserAction> GetEnumerator() {
         return _items.GetEnumerator();
      }

      /// <summary>
      /// Returns an enumerator that iterates through the collection.
      /// </summary>
      /// <returns>
      /// An <see cref="T:System.Collections.IEnumerator"/>
      /// object that can be used to iterate through the collection.
      /// </returns>
      /// <filterpriority>2</filterpriority>
      IEnumerator IEnumerable.GetEnumerator() {
         return GetEnumerator();
      }
      #endregion
   }
}
