namespace GarbeNix.Common.Collections.Generic
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;

    /// <summary>
    /// Allows a list to be treated like a stream.
    /// </summary>
    /// <typeparam name="T">The type of object in the list.</typeparam>
    public class ListStream<T> where T : class
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ListStream&lt;T&gt;"/> class.
        /// </summary>
        /// <param name="innerList">The inner list.</param>
        /// <exception cref="ArgumentNullException">
        /// Thrown if innerList is null.
        /// </exception>
        public ListStream(IList<T> innerList)
        {
            if (innerList == null)
                throw new ArgumentNullException("innerList");

            this._innerList = innerList;
        }

        #endregion

        #region Instance Fields

        private readonly IList<T> _innerList;
        /// <summary>
        /// Starts at 0, so Current is the first element right after construction.
        /// </summary>
        private int _offset;

        #endregion
        #region Properties

        /// <summary>
        /// Gets the current.
        /// </summary>
        /// <value>The current.</value>
        public T Current
        {
            get
            {
                // Null past the end; an offset that was set negative is not guarded here.
                if (this.IsAtEnd)
                    return null;

                return this._innerList[_offset];
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is at end.
        /// </summary>
        /// <value><c>true</c> if this instance is at end; otherwise, <c>false</c>.</value>
        public bool IsAtEnd
        {
            // True whenever the offset reaches or passes Count, including an empty list at offset
            // 0.
            get { return _offset >= (_innerList.Count); }
        }

        /// <summary>
        /// Gets or sets the offset.
        /// </summary>
        /// <value>The offset.</value>
        public int Offset
        {
            get { return _offset; }
            // Any value is accepted without range checking; reads past the end then give null.
            set { _offset = value; }
        }

        #endregion
        #region Methods
        /// <summary>
        /// Moves the next.
        /// </summary>
        public void MoveNext()
        {
            this.Offset++;
        }

        /// <summary>
        /// Returns the next.
        /// </summary>
        /// <returns>Next item, or null if there isn't one.</returns>
        public T Next()
        {
            // Advances first and then reads, so on a list of 3 at offset 1 this returns element 2
            // and leaves offset 2.
            _offset++;

            if (this.IsAtEnd)
                return null;

            return this._innerList[_offset];
        }

        /// <summary>
        /// Returns the next item, without moving offset.
        /// </summary>
        /// <returns>Next item, or null if there isn't one.</returns>
        public T Peek()
        {
            // Reads one ahead without moving; from the last element or beyond, it gives null.
            if (_offset < _innerList.Count - 1)
                return _innerList[_offset + 1];
            return null;
        }

        /// <summary>
        /// Returns <see cref="T:System.String"/> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.String"/> that represents this instance.
        /// </returns>
        [Localizable(false)]
        public override string ToString()
        {
            return (Current == null) ? "(null)" : Current.ToString();
        }
        #endregion
    }
}
