using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Input;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility {

   /// <summary>
   /// A class representing a user action with delegate execution.
   /// </summary>
   public class UserDelegateAction : ActionBase {

      /// <summary>
      /// Unlike UserAction&lt;T&gt;, this runs the caller's delegate directly instead of posting an
      /// event.
      /// </summary>
      private readonly System.Action _execute;

      /// <summary>
      /// Initializes a new instance of <see cref="UserDelegateAction"/>.
      /// </summary>
      /// <param name="key">The action key.</param>
      /// <param name="name">The action name.</param>
      /// <param name="description">The action description.</param>
      /// <param name="execute">The delegate to execute.</param>
      public UserDelegateAction([Localizable(false)] string key, string name, string description, System.Action execute)
         : this(key, name, description, false, execute, Enumerable.Empty<HotkeyBinding>()) {
      }

      /// <summary>
      /// Initializes a new instance of <see cref="UserDelegateAction"/>.
      /// </summary>
      /// <param name="key">The action key.</param>
      /// <param name="name">The action name.</param>
      /// <param name="description">The action description.</param>
      /// <param name="isGlobal">A flag indicating whether the hotkey is global.</param>
      /// <param name="execute">The delegate to execute.</param>
      /// <param name="modifiers">A valid set of ModiferKeys.</param>
      /// <param name="chordKeys">A valid set of keys to complete a binding.</param>
      public UserDelegateAction([Localizable(false)] string key, string name, string description, bool isGlobal, System.Action execute,
                                ModifierKeys modifiers,
                                params Key[] chordKeys) : this(key, name, description, isGlobal, execute, new[] { new HotkeyBinding(modifiers, chordKeys) }) {
      }

      /// <summary>
      /// Initializes a new instance of <see cref="UserDelegateAction"/>.
      /// </summary>
      /// <param name="key">The action key.</param>
      /// <param name="name">The action name.</param>
      /// <param name="description">The action description.</param>
      /// <param name="isGlobal">A flag indicating whether the hotkey is global.</param>
      /// <param name="execute">The delegate to execute.</param>
      /// <param name="bindings">The set of hotkey bindings.</param>
      public UserDelegateAction(string key, string name, string description, bool isGlobal, System.Action execute,
                                IEnumerable<IHotkeyBinding> bindings)
         : base(key, name, description, isGlobal, bindings) {
         // The delegate is stored unchecked, so a null execute makes Execute return null and
         // callers invoking it fail. The four-argument constructor registers no hotkeys and is not
         // global. The modifiers overload wraps its keys into exactly one HotkeyBinding.
         _execute = execute;
      }

      /// <summary>
      /// Gets the delegate action to execute.
      /// </summary>
      public override System.Action Execute {
         // Returns the same delegate instance that was passed in, every time.
         get { return _execute; }
      }
   }
}
