using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Input;
using GarbeNix.UI.Events;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility {

   /// <summary>
   /// A generic implementation of <see cref="ActionBase"/>
   /// </summary>
   /// <typeparam name="T">The event type to execute.</typeparam>
   public class UserAction<T> : ActionBase where T : new() {

      /// <summary>
      /// Created once in the constructor, so Execute returns the same delegate instance every time.
      /// </summary>
      private readonly System.Action _execute;

      /// <summary>
      /// Initializes a new instance of <see cref="UserAction{T}"/>.
      /// </summary>
      /// <param name="key">The unique key of the item.</param>
      /// <param name="name">The name of the item.</param>
      /// <param name="description">The description of the item.</param>
      public UserAction([Localizable(false)] string key, string name, string description)
         : this(key, name, description, false, Enumerable.Empty<HotkeyBinding>()) {
      }

      /// <summary>
      /// Initializes a new instance of <see cref="UserAction{T}"/>.
      /// </summary>
      /// <param name="key">The unique key of the item.</param>
      /// <param name="name">The name of the item.</param>
      /// <param name="description">The description of the item.</param>
      /// <param name="isGlobal">A flag indicating whether the hotkey is global.</param>
      /// <param name="modifiers">The modifier keys for the hotkeys.</param>
      /// <param name="chordKeys">The keys that complete the hotkey chord.</param>
      public UserAction([Localizable(false)] string key, string name, string description, bool isGlobal, ModifierKeys modifiers,
                        params Key[] chordKeys) : this(key, name, description, isGlobal, new[] { new HotkeyBinding(modifiers, chordKeys) }) {
      }

      /// <summary>
      /// Initializes a new instance of <see cref="UserAction{T}"/>.
      /// </summary>
      /// <param name="key">The unique key of the item.</param>
      /// <param name="name">The name of the item.</param>
      /// <param name="description">The description of the item.</param>
      /// <param name="isGlobal">A flag indicating whether the hotkey is global.</param>
      /// <param name="bindings">The hotkey bindings to use.</param>
      public UserAction([Localizable(false)] string key, string name, string description, bool isGlobal, IEnumerable<IHotkeyBinding> bindings)
         : base(key, name, description, isGlobal, bindings) {
         // Every invocation builds a fresh T through the parameterless constructor required by the
         // new() constraint, then posts it to GlobalEventRouter. No event instance is ever shared
         // between runs. The three-argument constructor registers no hotkeys and is not global.
         // The modifiers overload wraps its keys into exactly one HotkeyBinding.
         _execute = () => GlobalEventRouter.PostEvent(new T());
      }

      /// <summary>
      /// Gets the delegate action to execute.
      /// </summary>
      public override System.Action Execute {
         // Never null, because the constructor always assigns it.
         get { return _execute; }
      }
   }
}
