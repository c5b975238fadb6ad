using System;
using System.Collections.Generic;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Represents a normal row of data in a table.
    /// </summary>
    public class TableDataRow : TableRow
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TableDataRow"/> class.
        /// </summary>
        public TableDataRow()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableDataRow"/> class.
        /// </summary>
        /// <param name="strings">
        /// The strings.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="strings"/> is null.</para> 
        /// </exception>
        public TableDataRow(IEnumerable<string> strings)
        {
            // A null sequence throws, while an empty sequence gives a row with no cells.
            if (strings == null)
                throw new ArgumentNullException("strings");

            // Each string becomes its own data cell, in input order; a null string is passed
            // through to the cell unchanged.
            foreach (string cellText in strings)
                this.Add(new TableDataCell(cellText));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableDataRow"/> class.
        /// </summary>
        /// <param name="documentObjects">
        /// The data cells.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="documentObjects"/> is null.</para> 
        /// </exception>
        public TableDataRow(IEnumerable<TableDataCell> documentObjects)
        {
            if (documentObjects == null)
                throw new ArgumentNullException("documentObjects");

            // Cells are added as given, so the same cell instance can be placed in more than one
            // row if the caller reuses it.
            foreach (TableDataCell documentObject in documentObjects)
                this.Add(documentObject);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableDataRow"/> class.
        /// </summary>
        /// <param name="documentObjects">
        /// The document objects.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="documentObjects"/> is null.</para> 
        /// </exception>
        public TableDataRow(IEnumerable<DocumentObject> documentObjects)
        {
            if (documentObjects == null)
                throw new ArgumentNullException("documentObjects");

            foreach (DocumentObject documentObject in documentObjects)
            {
                // Existing data cells are kept as they are; any other object, header cells
                // included, is wrapped in a new data cell so the row only ever holds data cells
                // from this constructor.
                if (documentObject is TableDataCell)
                    this.Add(documentObject);
                else
                    this.Add(new TableDataCell(documentObject));
            }
        }

        /// <summary>
        /// Specifies what type of object the current <see cref="DocumentObject"/> is.
        /// </summary>
        public override DocumentObjectType ObjectType
        {
            get { return DocumentObjectType.TableDataRow; }
        }
    }
}
