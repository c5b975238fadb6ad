using System;
using System.Collections.Generic;
using App.Support;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Represents a row of data in a table.
    /// </summary>
    public abstract class TableRow : DocumentObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TableRow"/> class.
        /// </summary>
        protected TableRow()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableRow"/> class.
        /// </summary>
        /// <param name="documentObjects">
        /// The table cells.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="documentObjects"/> is null.</para> 
        /// </exception>
        protected TableRow(IEnumerable<TableCell> documentObjects)
        {
            // Shared by subclasses that already hold typed cells; a null sequence throws and an
            // empty one leaves the row empty.
            if (documentObjects == null)
                throw new ArgumentNullException("documentObjects");

            foreach (TableCell cell in documentObjects)
                this.Add(cell);
        }

        /// <summary>
        /// Gets a value indicating whether this instance contains header cells.
        /// </summary>
        public bool ContainsHeaderCells
        {
            // Decided by the row's type, not its contents, so a data row that holds a header cell
            // still reports false.
            get { return this is TableHeaderRow; }
        }

        /// <summary>
        /// Determines if a given document object is a valid child of the current instance.
        /// </summary>
        /// <param name="document">
        /// The document object to test.
        /// </param>
        /// <returns>
        /// A <see cref="bool"/> indicating if the given document object is a
        /// valid child of the current instance.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="document"/> is null.</para> 
        /// </exception>
        public override bool ItemIsAValidChild(DocumentObject document)
        {
            if (document == null)
                throw new ArgumentNullException("document");

            // A row accepts header and data cells alike; the row type does not restrict which cell
            // kind it holds.
            return
                TableRow._validTableCellTypes.Contains(document.ObjectType);
        }

        private static readonly ObjectTypeSet _validTableCellTypes = new ObjectTypeSet
            {
                DocumentObjectType.TableHeaderCell,
                DocumentObjectType.TableDataCell
            };

        /// <summary>
        /// The renderer closes the row after all its cells have been rendered.
        /// </summary>
        internal override void PostRender(
            IRenderer rendererObject,
            RenderState state)
        {
            rendererObject.PostRender(this);
        }

        internal override void PreRender(
            IRenderer rendererObject,
            RenderState state)
        {
            rendererObject.PreRender(this);
        }
    }
}
