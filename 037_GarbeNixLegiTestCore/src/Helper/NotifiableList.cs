using System.Collections.Generic;

using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>Class NotifiableList
    /// </summary>
    /// <typeparam name="T">The type of item contained in the collection</typeparam>
    public sealed class NotifiableList<T> : System.Collections.ObjectModel.ObservableCollection<T>, INotifiableList<T>
    {
        /// <summary>Initializes a new instance of the <see cref="NotifiableList{T}" /> class.</summary>
        public NotifiableList()
        {
        }

        /// <summary>Initializes a new instance of the <see cref="NotifiableList{T}" /> class.</summary>
        /// <param name="items">The items.</param>
        public NotifiableList(IEnumerable<T> items)
            : base(items)
        {
        }
    }
}
