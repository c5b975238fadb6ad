using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility {

   /// <summary>
   /// Represents a split button in the user's ribbon.
   /// </summary>
   public class RibbonSplitButton : RibbonControlItem, IRibbonSplitButton {

      /// <summary>
      /// Initializes a new instance of <see cref="RibbonSplitButton"/>
      /// </summary>
      /// <param name="key">The unique key of the item.</param>
      /// <param name="title">The title of the item.</param>
      /// <param name="order">The order of the item.</param>
      /// <param name="toolTipText">The tool tip text</param>
      /// <param name="selectedItemKey">The default drop down selected</param>
      /// <param name="items">The drop down items of the button.</param>
      /// <param name="stateChangeAction">The action to run when the item is pressed.</param>
      /// <param name="pressedAction">The user action you would like to set to use on press</param>
      public RibbonSplitButton([Localizable(false)] string key, string title, int order, string toolTipText,
                               string selectedItemKey, IEnumerable<IRibbonDropDownItem> items, Action<IRibbonDropDownItem> stateChangeAction,
                               IUserAction pressedAction)
         : base(key, title, order) {
         // Create our items list.
         Items = new RibbonItemCollection<IRibbonDropDownItem>(items);

         // StateChangeAction receives the drop-down item that was chosen, while PressedAction is
         // the user action for the button itself. Neither they nor the tooltip are checked for
         // null; each is stored exactly as given. The items list follows the collection rules:
         // null gives none, and duplicate keys throw.
         StateChangeAction = stateChangeAction;
         ToolTipText = toolTipText;

         // saves the current selected item key
         SelectedItemKey = selectedItemKey;


         // The selected key is not checked against Items, so it may name an item that is absent.
         // It remains settable after construction, while every other member is fixed.
         PressedAction = pressedAction;
      }

      #region Implementation of IRibbonSplitButton
      /// <summary>
      /// Gets the drop down items of the button.
      /// </summary>
      public IRibbonItemCollection<IRibbonDropDownItem> Items { get; private set; }

      /// <summary>
      /// Gets the user action to run when the button is pressed.
      /// </summary>
      public IUserAction PressedAction { get; private set; }

      /// <summary>
      /// Gets the key of the currently selected item.
      /// </summary>
      public string SelectedItemKey { get; set; }

      /// <summary>
      /// Gets the action to run when an item in the button is selected.
      /// </summary>
      public Action<IRibbonDropDownItem> StateChangeAction { get; private set; }

      /// <summary>
      /// Gets the tool tip text for the button.
      /// </summary>
      public string ToolTipText { get; private set; }
      #endregion
   }
}
