using System.ComponentModel;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility {

   /// <summary>
   /// A label that can be added to the user's ribbon.
   /// </summary>
   public class RibbonLabel : RibbonControlItem, IRibbonLabel {

      /// <summary>
      /// Initializes a new instance of <see cref="RibbonLabel"/>
      /// </summary>
      /// <param name="key">The unique key of the item.</param>
      /// <param name="order">The order of the item.</param>
      public RibbonLabel([Localizable(false)] string key, int order)
         : base(key, string.Empty, order) {
      }

      /// <summary>
      /// Gets the default text of the label.  Default text is
      /// retained if the item is removed from the Ribbon.
      /// </summary>
      public string DefaultText { get; set; }

      /// <summary>
      /// Gets the text of the label.
      /// </summary>
      public string Text { get; set; }
   }
}
