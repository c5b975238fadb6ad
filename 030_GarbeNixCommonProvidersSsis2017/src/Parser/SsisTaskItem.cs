namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;

    using Microsoft.SqlServer.Dts.Runtime;

    /// <summary>
    /// Represents an item that may have custom UI for rendering on a package (a task is translated into a DesignerItem)
    /// </summary>
    public class SsisTaskItem : SsisItem
    {
        /// <summary>
        /// Initializes a new instance of the SsisTaskItem class
        /// </summary>
        /// <param name="owningList">The list of items that owns this item</param>
        /// <param name="baseItem">The item underneath this create</param>
        /// <param name="application">The parent application for the designer</param>
        public SsisTaskItem(IList<SsisItem> owningList, object baseItem, Application application)
            : base(owningList)
        {
            // Icon lookup runs first and returns null for a null base item or application.
            this.Icon = SsisImageExtractor.GetTaskIcon32X32(baseItem, application);
            var idName = baseItem as IDTSName;

            if (idName != null)
            {
                Guid guid;
                // A non-GUID id gives Guid.Empty, so several items may share that id.
                this.Id = Guid.TryParse(idName.ID, out guid) ? guid : Guid.Empty;
                this.Name = idName.Name;
            }
            else
            {
                this.Id = Guid.Empty;
                // Items without a base executable get an empty name rather than null.
                this.Name = string.Empty;
            }
        }

        /// <summary>
        /// Accepts a package renderer to visit this item and render with the renderer
        /// </summary>
        /// <param name="packageRenderer">The renderer that will render this item</param>
        /// <param name="graphics">The graphics context the renderer needs for rendering</param>
        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
        {
            if (packageRenderer == null)
            {
                throw new ArgumentNullException("packageRenderer");
            }

            // The default rendering; containers, paths and constraints override Accept to use
            // their own renderer methods.
            packageRenderer.RenderItem(graphics, this);
        }
    }
}
