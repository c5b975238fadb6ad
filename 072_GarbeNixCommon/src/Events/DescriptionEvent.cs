using System;

namespace GarbeNix.Common.Events
{
    /// <summary>
    /// Event that passes a description of an action that is occurring.
    /// </summary>
    public abstract class DescriptionEvent : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DescriptionEvent"/> class.
        /// </summary>
        /// <param name="description">The description.</param>
        protected DescriptionEvent(string description)
        {
            // Null is rejected here so ToString never returns null; an empty string is still
            // accepted.
            if (description == null) { throw new ArgumentNullException("description"); }

            Description = description;
        }

        /// <summary>
        /// Gets a description of the event.
        /// </summary>
        public string Description
        {
            get;
            private set;
        }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>
        /// A string that represents the current object.
        /// </returns>
        public override string ToString()
        {
            // Returns the description unchanged, so an empty description gives an empty string.
            return Description;
        }
    }
}
