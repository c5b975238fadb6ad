namespace GarbeNix.Common.Sql.Helper
{
    using System;
    using System.Collections.Generic;
    using Microsoft.SqlServer.Server;

    /// <summary>
    /// Defines extension methods for strongly-typed enumerables.
    /// </summary>
    public static class EnumerableExtensions
    {
        /// <summary>
        /// Converts a sequence into one that can be passed as a Table-Valued Parameter.
        /// </summary>
        /// <returns>
        /// A <see cref="Nullable"/>, or <see cref="IEnumerable&lt;SqlDataRecord&gt;"/>. <see langword="null"/> if
        /// <paramref name="source"/> is empty; otherwise, the processed sequence.
        /// </returns>
        /// <typeparam name="T">The type of element in the original source.</typeparam>
        /// <param name="source">
        /// The sequence to convert into a Table-Valued Parameter sequence.
        /// </param>
        /// <param name="factory">
        /// A function to produce a new instance of a <see cref="SqlDataRecord"/> from the source
        /// sequence's logic.
        /// </param>
        /// <param name="hydrator">
        /// A function to populate the supplied <see cref="SqlDataRecord"/> instance's properties from an instance
        /// of the source sequence.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// When the parameter <paramref name="source"/>, <paramref name="factory"/>, or <paramref name="hydrator"/>
        /// is a null reference.
        /// </exception>
        public static IEnumerable<SqlDataRecord> AsTableValuedParameter<T>(
            this ICollection<T> source, 
            Func<SqlDataRecord> factory,
            Action<SqlDataRecord, T> hydrator)
        {
            if (source==null)
            {
                throw new ArgumentNullException("source");
            }

            if (factory==null)
            {
                throw new ArgumentNullException("factory");
            }

            if (hydrator==null)
            {
                throw new ArgumentNullException("hydrator");
            }

            // An empty collection yields null, not an empty sequence. SqlClient rejects a
            // table-valued parameter whose enumerable produces no rows but accepts null, so
            // callers must pass null through as-is.
            if (source.Count==0)
            {
                return null;
            }

            // The checks above run eagerly. The iterator body below is deferred, so splitting it
            // out keeps argument errors at the call site rather than at first enumeration.
            return TVpEnumerable(source, factory, hydrator);
        }

        /// <summary>
        /// Method to internally produce the forward-only enumerable for the SQL
        /// table-valued parameter helper methods.
        /// </summary>
        /// <typeparam name="T">
        /// The type of element in the <paramref name="source"/> collection from
        /// which the values will be read.
        /// </typeparam>
        /// <param name="source">
        /// The list of elements from which to read values.
        /// </param>
        /// <param name="factory">
        /// The inline function that creates new SQL records.
        /// </param>
        /// <param name="hydrator">
        /// The inline function that sets the values in the SQL record.
        /// </param>
        /// <returns>
        /// An enumerable of <see cref="SqlDataRecord"/> instances for the
        /// TVP.
        /// </returns>
        /// <exception cref="NullReferenceException">
        /// Any given parameter is <c>null</c>.
        /// </exception>
        private static IEnumerable<SqlDataRecord> TVpEnumerable<T>(
            IEnumerable<T> source, Func<SqlDataRecord> factory,
            Action<SqlDataRecord, T> hydrator)
        {
            // One record is created and reused for every row. Each yielded item is the same
            // instance, overwritten by the next hydrate, so consumers must read it before
            // advancing and must not buffer the rows (for example, with ToList).
            SqlDataRecord record = factory();

            // forward-only enumerable
            foreach (T item in source)
            {
                // blast it over each time to set the values again
                hydrator(record, item);

                yield return record;
            }
        }
    }
}
