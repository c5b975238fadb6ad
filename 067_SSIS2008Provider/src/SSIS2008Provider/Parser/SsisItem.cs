using System;
using System.Collections.Generic;
using System.Drawing;

namespace SSIS2008Provider.Parser
{
    /// <summary>
    /// Base for every item on an SSIS 2008 package diagram: it sits in an owning list and carries its
    /// own id, name, position, size and icon.
    /// </summary>
    public abstract class SsisItem
    {
        protected SsisItem(IList<SsisItem> owningList)
        {
            OwningList = owningList;
        }

        /// <summary>
        /// Lets the renderer visit this item.
        /// </summary>
        public abstract void Accept(IPackageRenderer packageRenderer, Graphics graphics);

        /// <summary>
        /// Moves the item; paths override this to move their segments as well.
        /// </summary>
        public virtual void Translate(float xDelta, float yDelta)
        {
            Position = new PointF(Position.X + xDelta, Position.Y + yDelta);
        }

        public Guid Id { get; protected set; }

        public IList<SsisItem> OwningList { get; set; }

        public PointF Position { get; set; }

        public SizeF Size { get; set; }

        public string Name { get; set; }

        public Image Icon { get; set; }

        public bool HasLayoutInfo { get; set; }
    }
}
