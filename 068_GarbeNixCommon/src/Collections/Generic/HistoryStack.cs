namespace GarbeNix.Common.Collections.Generic
{
    using System.Collections.Generic;

    /// <summary>
    /// Acts like a history stack with the ability to track back and forward steps.
    /// </summary>
    /// <typeparam name="T">The type of object in the list.</typeparam>
    public class HistoryStack<T> where T : class
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="HistoryStack&lt;T&gt;"/> class.
        /// </summary>
        public HistoryStack()
        {
        }

        #endregion

        #region Instance Fields

        private readonly List<T> _history = new List<T>();

        /// <summary>
        /// -1 means empty; otherwise the index of the current entry in _history.
        /// </summary>
        private int _index = -1;

        #endregion

        #region Properties

        /// <summary>
        /// Gets a value indicating whether [back available].
        /// </summary>
        /// <value><c>true</c> if [back available]; otherwise, <c>false</c>.</value>
        public bool BackAvailable
        {
            // Back needs an entry before the current one, so index 0 has nothing to go back to.
            get { return (_index > 0); }
        }

        /// <summary>
        /// Gets a value indicating whether [forward available].
        /// </summary>
        /// <value><c>true</c> if [forward available]; otherwise, <c>false</c>.</value>
        public bool ForwardAvailable
        {
            get { return (_index < _history.Count - 1); }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Adds the specified item.
        /// </summary>
        /// <param name="item">The item.</param>
        public void Add(T item)
        {
            // An item appears at most once: an earlier visit is dropped before it is recorded
            // again.
            this.Remove(item);

            // Adding after going back discards the forward entries, as a browser does; for A,B,C
            // with current A, adding D gives A,D.
            while (_index < _history.Count - 1)
            {
                _history.RemoveAt(_index + 1);
            }

            _history.Add(item);
            // The new item always becomes the current entry at the end.
            _index = _history.Count - 1;
        }

        /// <summary>
        /// Backs this instance.
        /// </summary>
        /// <returns>T.</returns>
        public T Back()
        {
            if (_index > 0)
            {
                _index--;
                return _history[_index];
            }

            // Null at either end, so callers cannot tell an empty history from having nothing
            // further back.
            return null;
        }

        /// <summary>
        /// Clears this instance.
        /// </summary>
        public void Clear()
        {
            _history.Clear();
            _index = -1;
        }

        /// <summary>
        /// Forwards this instance.
        /// </summary>
        /// <returns>T.</returns>
        public T Forward()
        {
            if (_index < _history.Count - 1)
            {
                _index++;
                return _history[_index];
            }

            return null;
        }

        /// <summary>
        /// Removes the specified item.
        /// </summary>
        /// <param name="item">The item.</param>
        public void Remove(T item)
        {
            var index = _history.IndexOf(item);

            while (index >= 0)
            {
                _history.RemoveAt(index);
                // Entries before the current one shift down, so _index follows the current item;
                // removing the current entry itself leaves _index pointing at its successor, or
                // past the end if it was last.
                if (index < _index)
                {
                    _index--;
                }

                index = _history.IndexOf(item);
            }
        }

        #endregion
    }
}
