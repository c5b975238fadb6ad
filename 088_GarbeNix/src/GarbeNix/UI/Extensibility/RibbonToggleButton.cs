using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility {

   /// <summary>
   /// A class representing a toggle button on the ribbon.
   /// </summary>
   [SuppressMessage("Microsoft.Design", "CA1063:ImplementIDisposableCorrectly",
      Justification = "The base class implements IDisposable, IDisposable is not explicity declared on this class.")]
   public class RibbonToggleButton : RibbonImageItem, IRibbonToggleButton {

      /// <summary>
      /// Initializes a new instance of <see cref="RibbonToggleButton"/>
      /// </summary>
      /// <param name="key">The unique key of the item.</param>
      /// <param name="title">The title of the item.</param>
      /// <param name="order">The order of the item.</param>
      /// <param name="toolTipText">The tool tip text of the item.</param>
      /// <param name="largeImage">The large image of the item.</param>
      /// <param name="stateChangeAction">The action to run when the state of the button changes.</param>
      public RibbonToggleButton([Localizable(false)] string key, string title, int order,
                                string toolTipText, Image largeImage, Action<Boolean> stateChangeAction)
         : base(key, title, order, largeImage) {
         // This overload hands only the large image to the base class; the other overload also
         // passes a small one. Both store the delegate and tooltip unchecked, so null is kept as
         // given.
         StateChangeAction = stateChangeAction;
         // Pressed starts false. It is a plain settable property, so assigning it here never
         // invokes StateChangeAction; the delegate runs only when something outside this class
         // calls it.
         ToolTipText = toolTipText;
      }

      /// <summary>
      /// Initializes a new instance of <see cref="RibbonToggleButton"/>
      /// </summary>
      /// <param name="key">The unique key of the item.</param>
      /// <param name="title">The title of the item.</param>
      /// <param name="order">The order of the item.</param>
      /// <param name="toolTipText">The tool tip text of the item.</param>
      /// <param name="largeImage">The large image of the item.</param>
      /// <param name="smallImage">The small image of the item.</param>
      /// <param name="stateChangeAction">The action to run when the state of the button changes.</param>
      public RibbonToggleButton(string key, string title, int order, string toolTipText, Image largeImage, Image smallImage, Action<Boolean> stateChangeAction)
         : base(key, title, order, largeImage, smallImage) {
         // Identical to the other overload except that smallImage is also passed to the base.
         // Neither image is validated or copied here.
         StateChangeAction = stateChangeAction;
         ToolTipText = toolTipText;
      }

      #region Implementation of IRibbonToggleButton
      /// <summary>
      /// Gets or sets a value indicating whether the button is currently pressed.
      /// </summary>
      public bool Pressed { get; set; }

      /// <summary>
      /// Gets the action to run when the state of the button changes.
      /// </summary>
      public Action<Boolean> StateChangeAction { get; private set; }

      /// <summary>
      /// Gets the tool tip text.
      /// </summary>
      public string ToolTipText { get; private set; }
      #endregion
   }
}
