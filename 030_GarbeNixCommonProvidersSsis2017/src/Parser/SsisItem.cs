namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;

    /// <summary>
    /// Base class for items in an SSIS package
    /// </summary>
    public abstract class SsisItem
    {
        /// <summary>
        /// Accepts a package renderer to visit this item and render with the renderer
        /// </summary>
        /// <param name="packageRenderer">The renderer that will render this item</param>
        /// <param name="graphics">The graphics context the renderer needs for rendering</param>
        public abstract void Accept(IPackageRenderer packageRenderer, Graphics graphics);

        /// <summary>
        /// Initializes a new instance of the SsisItem class
        /// </summary>
        /// <param name="owningList">The list of items that owns this item</param>
        protected SsisItem(IList<SsisItem> owningList)
        {
            // The owning list is kept as given; this constructor does not add the item to it.
            this.OwningList = owningList;
        }

        /// <summary>
        /// This function translates an SsisItem. This translation should never be negative, so only positive translations are permitted along with no translation in any direction.
        /// </summary>
        /// <param name="xDelta">The x-direction to translate, must be positive</param>
        /// <param name="yDelta">The y-direction to translate, must be positive</param>
        public virtual void Translate(float xDelta, float yDelta)
        {
            // Only Position moves; subclasses holding more geometry, such as paths, must override
            // this and call the base.
            this.Position = new PointF(this.Position.X + xDelta, this.Position.Y + yDelta);
        }

        /// <summary>
        /// Gets or sets the GUID ID for this item
        /// </summary>
        public Guid Id { get; protected set; }

        /// <summary>
        /// Gets or sets the list of the items that owns this item
        /// </summary>
        public IList<SsisItem> OwningList { get; set; }

        /// <summary>
        /// Gets or sets the top left position for this item
        /// </summary>
        public PointF Position { get; set; }

        /// <summary>
        /// Gets or sets the size of this item
        /// </summary>
        public SizeF Size { get; set; }

        /// <summary>
        /// Gets or sets the name for this item
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the image if any that is used to render this item
        /// </summary>
        public Image Icon { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether or not this item has layout information so it can be rendered on an SSIS package
        /// </summary>
        public bool HasLayoutInfo { get; set; }
    }
}
