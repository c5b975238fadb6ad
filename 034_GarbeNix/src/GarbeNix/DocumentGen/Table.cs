using System;
using App.Support;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    /// <summary>
    /// Represents a table element in a document.
    /// </summary>
    public class Table : DocumentObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Table"/> class.
        /// </summary>
        public Table()
        {
        }

        /// <summary>
        /// Specifies what type of object the current <see cref="DocumentObject"/> is.
        /// </summary>
        public override DocumentObjectType ObjectType
        {
            get { return DocumentObjectType.Table; }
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
            // A null argument is rejected here rather than reaching the set lookup, so callers get
            // a named parameter in the exception.
            if (document == null)
                throw new ArgumentNullException("document");

            // Only header and data rows may sit directly in a table; cells, paragraphs or nested
            // tables are refused and must be wrapped in a row first.
            return
                Table._validTableChildTypes.Contains(document.ObjectType);
        }

        private static readonly ObjectTypeSet _validTableChildTypes = new ObjectTypeSet
            {
                DocumentObjectType.TableDataRow,
                DocumentObjectType.TableHeaderRow
            };

        /// <summary>
        /// Rendering is split into a pre and post pass so the renderer can open the table before
        /// its rows are rendered and close it afterwards.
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
