using System;
using GarbeNix.UI.Extensibility.Interfaces;

namespace ActivityLogs {

   internal class StatusBarLabel : IStatusBarLabel {

      /// <summary>
      /// Initializes a new instance of <see cref="StatusBarLabel"/>
      /// </summary>
      /// <param name="key">The unique key of the item.</param>
      public StatusBarLabel(string key) {
         // Only null is rejected; an empty key is accepted. The key cannot change after
         // construction.
         if (key == null) {
            throw new ArgumentNullException("key");
         }
         Key = key;
      }

      #region Implementation of IStatusBarLabel
      /// <summary>
      /// Gets the unique key of the item.
      /// </summary>
      public string Key { get; private set; }
      #endregion
   }
}
