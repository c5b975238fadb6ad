/*
 * Carries one boolean from an event raiser to its handlers, fixed once the constructor sets it.
 */
#region Imports

using System;

#endregion

namespace GarbeNix.Common.Events
{
    /// <summary>
    /// Portable event args class
    /// </summary>
    public sealed class BooleanEventArgs: EventArgs
    {
        public BooleanEventArgs(bool value) 
        {
            Value = value;
        }

        /// <summary>
        /// The private setter keeps handlers from changing the value they receive.
        /// </summary>
        public bool Value { get; private set; }
    }
}
