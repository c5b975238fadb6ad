/*
 * Turns a Telerik composite filter descriptor collection into one predicate over T, built once in
 * the constructor by GetFilter; IsValid then applies that stored predicate to each item.
 */
using System;
using GarbeNix.TaskFactory.CompositeFilterExtensions;
using Telerik.Windows.Data;

namespace GarbeNix.TaskFactory.FileGateway
{
    internal class CompositeFilter<T>
    {
        private readonly Func<T, bool> _filter;

        public CompositeFilter(CompositeFilterDescriptorCollection filters)
        {
            if (filters == null)
            {
                throw new ArgumentNullException("filters");
            }

            _filter = filters.GetFilter<T>();
        }

        public bool IsValid(T item)
        {
            return _filter(item);
        }
    }
}
