using System;

namespace GarbeNix.Common.Events
{
    /// <summary>
    /// Event that passes a single value.
    /// </summary>
    /// <typeparam name="T">Type of the value.</typeparam>
    public class SingleValueEventArgs<T> : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SingleValueEventArgs{T}"/> class.
        /// </summary>
        /// <param name="value">The value.</param>
        public SingleValueEventArgs(T value)
        {
            // Stored as given; null is allowed for reference types.
            Value = value;
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        public T Value { get; private set; }
    }
}
