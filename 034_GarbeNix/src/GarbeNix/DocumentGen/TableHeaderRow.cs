using System;
using System.Collections.Generic;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Represents a row of headers in a table.
    /// </summary>
    public class TableHeaderRow : TableRow
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TableHeaderRow"/> class.
        /// </summary>
        public TableHeaderRow()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableHeaderRow"/> class.
        /// </summary>
        /// <param name="strings">
        /// The strings.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="strings"/> is null.</para> 
        /// </exception>
        public TableHeaderRow(IEnumerable<string> strings)
        {
            // A null sequence throws, while an empty sequence gives a header row with no cells.
            if (strings == null)
                throw new ArgumentNullException("strings");

            // Each string becomes a header cell holding one paragraph, in input order.
            foreach (string header in strings)
                this.Add(new TableHeaderCell(header));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableHeaderRow"/> class.
        /// </summary>
        /// <param name="documentObjects">
        /// The header cells.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="documentObjects"/> is null.</para> 
        /// </exception>
        public TableHeaderRow(IEnumerable<TableHeaderCell> documentObjects)
        {
            if (documentObjects == null)
                throw new ArgumentNullException("documentObjects");

            // Header cells are added as given, without wrapping or copying.
            foreach (TableHeaderCell documentObject in documentObjects)
                this.Add(documentObject);
        }

        /// <summary>
        /// Specifies what type of object the current <see cref="DocumentObject"/> is.
        /// </summary>
        public override DocumentObjectType ObjectType
        {
            get { return DocumentObjectType.TableHeaderRow; }
        }
    }
}
