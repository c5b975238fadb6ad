/*
 * Forwards every ICollection member for PropertyExpression items to one private list, so callers
 * get plain list behaviour: insertion order, duplicates allowed and equality-based Contains and
 * Remove.
 */
#region usings

using System.Collections.Generic;

#endregion

namespace GarbeNix.Common.Providers.Ssis2017
{
    internal class Expressions : ICollection<PropertyExpression>
    {
        /// <summary>
        /// The only state; every member reads or changes this list and nothing else.
        /// </summary>
        readonly IList<PropertyExpression> _expressions = new List<PropertyExpression>();

        public IEnumerator<PropertyExpression> GetEnumerator()
        {
            return _expressions.GetEnumerator();
        }

        /// <summary>
        /// The non-generic enumerator reuses the generic one, so both see the same items.
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public void Add(PropertyExpression item)
        {
            _expressions.Add(item);
        }

        public void Clear()
        {
            _expressions.Clear();
        }

        public bool Contains(PropertyExpression item)
        {
            return _expressions.Contains(item);
        }

        public void CopyTo(PropertyExpression[] array, int arrayIndex)
        {
            _expressions.CopyTo(array, arrayIndex);
        }

        public bool Remove(PropertyExpression item)
        {
            return _expressions.Remove(item);
        }

        public int Count
        {
            get { return _expressions.Count; }
        }

        public bool IsReadOnly
        {
            // Reported from the inner List, so this is false and Add, Remove and Clear are always
            // allowed.
            get { return _expressions.IsReadOnly; }
        }
    }
}
