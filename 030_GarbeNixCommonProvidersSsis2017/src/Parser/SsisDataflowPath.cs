namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Represents a path in a dataflow task
    /// </summary>
    public sealed class SsisDataflowPath : SsisPath
    {
        /// <summary>
        /// Initializes a new instance of the SsisDataflowPath class
        /// </summary>
        /// <param name="owningList">The list of items that this path is apart of</param>
        /// <param name="pathId">The id of the path</param>
        /// <param name="isErrorOutput">Whether or not this path is an error output</param>
        public SsisDataflowPath(IList<SsisItem> owningList, int pathId, bool isErrorOutput)
            : base(owningList, null)
        {
            // No base item is passed, so the base constructor finds no IDTSName: Id stays
            // Guid.Empty, Name is empty and Icon is null. PathId is the only identifier.
            this.PathId = pathId;
            // Fixed at construction; the renderer reads it to draw error outputs differently from
            // normal outputs.
            this.IsErrorOutput = isErrorOutput;
        }

        /// <summary>
        /// Gets the id of the dataflow path
        /// </summary>
        public int PathId { get; private set; }

        /// <summary>
        /// Gets whether or not this path renders an error output
        /// </summary>
        public bool IsErrorOutput { get; private set; }

        /// <summary>
        /// Accepts a package renderer to visit this item and render with the renderer
        /// </summary>
        /// <param name="packageRenderer">The renderer that will render this item</param>
        /// <param name="graphics">The graphics context the renderer needs for rendering</param>
        public override void Accept(IPackageRenderer packageRenderer, System.Drawing.Graphics graphics)
        {
            if (packageRenderer == null)
            {
                throw new ArgumentNullException("packageRenderer");
            }

            // Overrides the path rendering inherited from SsisTaskItem so data-flow paths use
            // their own renderer method.
            packageRenderer.RenderDataflowPath(graphics, this);
        }
    }
}
