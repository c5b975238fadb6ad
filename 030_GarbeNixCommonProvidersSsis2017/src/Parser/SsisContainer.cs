namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System;
    using System.Collections.Generic;

    using Microsoft.SqlServer.Dts.Runtime;

    /// <summary>
    /// Container item for SSIS packages
    /// </summary>
    public class SsisContainer : SsisTaskItem
    {
        /// <summary>
        /// Initializes a new instance of the SsisContainer class
        /// </summary>
        /// <param name="owningList">The list of items that owns this container</param>
        /// <param name="executable">The executable behind this container</param>
        /// <param name="application">The application for this container</param>
        public SsisContainer(IList<SsisItem> owningList, Executable executable, Application application)
            : base(owningList, executable, application)
        {
            // Children start empty and are filled by whoever builds the model; the list instance
            // is never replaced, so callers may hold on to it.
            this.Children = new List<SsisItem>();
        }

        /// <summary>
        /// Gets any child SsisItems that are in
        /// this container
        /// </summary>
        public IList<SsisItem> Children { get; private set; }

        /// <summary>
        /// Gets or sets the height of the header of the container
        /// </summary>
        public float HeaderHeight { get; set; }

        /// <summary>
        /// Gets or sets whether or not the container is expanded
        /// </summary>
        public bool IsExpanded { get; set; }

        /// <summary>
        /// Accepts a package renderer to visit this item and render with the renderer
        /// </summary>
        /// <param name="packageRenderer">The renderer that will render this item</param>
        /// <param name="graphics">The graphics context the renderer needs for rendering</param>
        public override void Accept(IPackageRenderer packageRenderer, System.Drawing.Graphics graphics)
        {
            // Guard matches every other Accept override so a missing renderer fails here rather
            // than inside the visitor.
            if (packageRenderer == null)
            {
                throw new ArgumentNullException("packageRenderer");
            }

            // Containers dispatch to RenderContainer instead of RenderItem, so groups derived from
            // this class also render as containers unless they override Accept.
            packageRenderer.RenderContainer(graphics, this);
        }
    }
}
