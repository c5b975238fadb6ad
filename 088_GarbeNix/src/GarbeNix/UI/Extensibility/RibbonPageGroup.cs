using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility {

   /// <summary>
   /// A container for ribbon controls.  Represents a group displayed on a given page or tab.
   /// </summary>
   public class RibbonPageGroup : RibbonItem, IRibbonPageGroup {

      /// <summary>
      /// Initializes a new instance of <see cref="RibbonPageGroup"/>
      /// </summary>
      /// <param name="key">The unique key of the item.</param>
      /// <param name="title">The title of the group.</param>
      public RibbonPageGroup([Localizable(false)] string key, string title)
         : this(key, title, Enumerable.Empty<IRibbonButton>(),
                Enumerable.Empty<IRibbonDropDownButton>(),
                Enumerable.Empty<IRibbonDropDownCommandButton>(),
                Enumerable.Empty<IRibbonToggleButton>(),
                Enumerable.Empty<IRibbonLabel>(),
                Enumerable.Empty<IRibbonSplitButton>()) {
      }

      /// <summary>
      /// Initializes a new instance of <see cref="RibbonPageGroup"/>
      /// </summary>
      /// <param name="key">The unique key of the item.</param>
      /// <param name="title">The title of the item.</param>
      /// <param name="buttons">The buttons on the group.</param>
      /// <param name="dropDownButtons">The drop down buttons on the group.</param>
      /// <param name="dropDownCommandButtons">The group's drop down command buttons.</param>
      /// <param name="toggleButtons">The toggle buttons on the group.</param>
      /// <param name="labels">The labels on the group.</param>
      /// <param name="splitButtons">The split buttons on the group.</param>
      public RibbonPageGroup(string key, string title, IEnumerable<IRibbonButton> buttons, IEnumerable<IRibbonDropDownButton> dropDownButtons,
                             IEnumerable<IRibbonDropDownCommandButton> dropDownCommandButtons, IEnumerable<IRibbonToggleButton> toggleButtons,
                             IEnumerable<IRibbonLabel> labels, IEnumerable<IRibbonSplitButton> splitButtons) : base(key, title) {
         // Each kind of control gets its own keyed collection, so a key need only be unique within
         // one kind. The same key may be used by a button and by a label. A null sequence gives an
         // empty collection, but a duplicate key inside one sequence throws and aborts
         // construction. The setters are private, so these six collections stay the same instances
         // for the life of the group; only their contents change. The two-argument constructor
         // starts all six empty.
         Buttons = new RibbonItemCollection<IRibbonButton>(buttons);
         DropDownButtons = new RibbonItemCollection<IRibbonDropDownButton>(dropDownButtons);
         DropDownCommandButtons = new RibbonItemCollection<IRibbonDropDownCommandButton>(dropDownCommandButtons);
         ToggleButtons = new RibbonItemCollection<IRibbonToggleButton>(toggleButtons);
         Labels = new RibbonItemCollection<IRibbonLabel>(labels);
         SplitButtons = new RibbonItemCollection<IRibbonSplitButton>(splitButtons);
      }

      #region Implementation of IRibbonPageGroup
      /// <summary>
      /// Gets the buttons on the group.
      /// </summary>
      public IRibbonItemCollection<IRibbonButton> Buttons { get; private set; }

      /// <summary>
      /// Gets the drop down buttons on the group.
      /// </summary>
      public IRibbonItemCollection<IRibbonDropDownButton> DropDownButtons { get; private set; }

      /// <summary>
      /// Gets the drop down command buttons on the group.
      /// </summary>
      public IRibbonItemCollection<IRibbonDropDownCommandButton> DropDownCommandButtons { get; private set; }

      /// <summary>
      /// Gets the labels on the group.
      /// </summary>
      public IRibbonItemCollection<IRibbonLabel> Labels { get; private set; }

      /// <summary>
      /// Gets the split buttons on the group.
      /// </summary>
      public IRibbonItemCollection<IRibbonSplitButton> SplitButtons { get; private set; }

      /// <summary>
      /// Gets the toggle buttons on the group.
      /// </summary>
      public IRibbonItemCollection<IRibbonToggleButton> ToggleButtons { get; private set; }
      #endregion
   }
}
