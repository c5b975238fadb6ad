/*
 * Base type for the elements of a parsed package diagram. It holds identity, display name, icon,
 * layout position and size, and the list the item belongs to. Concrete items choose their drawing
 * call through Accept, which the renderer drives. Translate moves the item's layout by a delta.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;

namespace GarbeNix.Common.Providers.Ssis2012.Parser
{
    public abstract class SsisItem
    {
        #region Fields

        private IList<SsisItem> owningList;
        private string name;
        private Image icon;

        #endregion

        #region Constructors

        protected SsisItem(IList<SsisItem> owningList)
        {
            OwningList = owningList;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Only subclasses assign this; SsisTaskItem falls back to Guid.Empty when the source id is
        /// not a GUID.
        /// </summary>
        public Guid Id { get; protected set; }

        public IList<SsisItem> OwningList
        {
            get { return owningList; }
            set { owningList = value; }
        }

        public PointF Position { get; set; }

        public SizeF Size { get; set; }

        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public Image Icon
        {
            get { return icon; }
            set { icon = value; }
        }

        public bool HasLayoutInfo { get; set; }

        #endregion

        #region Methods

        #region Public Methods

        /// <summary>
        /// Double dispatch: each subclass calls the renderer method matching its own type and
        /// passes itself, so the renderer receives the concrete item.
        /// </summary>
        public abstract void Accept(IPackageRenderer packageRenderer, Graphics graphics);

        [SuppressMessage(
            "Microsoft.Naming",
            "CA1704:IdentifiersShouldBeSpelledCorrectly",
            MessageId = "x",
            Justification = "Reviewed")]
        [SuppressMessage(
            "Microsoft.Naming",
            "CA1704:IdentifiersShouldBeSpelledCorrectly",
            MessageId = "y",
            Justification = "Reviewed")]
        public virtual void Translate(float xDelta, float yDelta)
        {
            // PointF is a struct, so the property is replaced rather than changed in place; for
            // example, (10, 20) moved by (5, -3) becomes (15, 17).
            Position = new PointF(Position.X + xDelta, Position.Y + yDelta);
        }

        #endregion
        #endregion
    }
}
