using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility {

   /// <summary>
   /// A container for all other ribbon objects.  Represents a top level page
   /// in the BIDS ribbon.  Will be shown on its own and extensions will be 
   /// allowed to add the pages ribbons that belong to them.
   /// </summary>
   public class RibbonPage : RibbonItem, IRibbonPage {

      /// <summary>
      /// Initializes a new instance of <see cref="RibbonPage"/>
      /// </summary>
      /// <param name="key">The unique identifier of the page.</param>
      /// <param name="title">The title of the page.</param>
      public RibbonPage([Localizable(false)] string key, string title)
         : this(key, title, Enumerable.Empty<IRibbonPageGroup>()) {
      }

      /// <summary>
      /// Initializes a new instance of <see cref="RibbonPage"/>
      /// </summary>
      /// <param name="key">The unique identifier of the page.</param>
      /// <param name="title">The title of the page.</param>
      /// <param name="groups">The groups the page contains.</param>
      public RibbonPage(string key, string title, IEnumerable<IRibbonPageGroup> groups)
         : base(key, title) {
         // Built once and never replaced; only its contents can change. The two-argument
         // constructor passes an empty sequence, null also yields an empty collection, and
         // duplicate group keys throw.
         Groups = new RibbonItemCollection<IRibbonPageGroup>(groups);
      }

      #region Implementation of IRibbonPage
      /// <summary>
      /// Gets the groups contained on the page.
      /// </summary>
      public IRibbonItemCollection<IRibbonPageGroup> Groups { get; private set; }
      #endregion
   }
}
