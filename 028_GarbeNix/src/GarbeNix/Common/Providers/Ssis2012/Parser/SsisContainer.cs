/*
 * A task item that holds child items and layout state for its header height and expanded flag,
 * drawn through the renderer's RenderContainer.
 */
namespace GarbeNix.Common.Providers.Ssis2012.Parser
{
    using Microsoft.SqlServer.Dts.Runtime;
    using System;
    using System.Collections.Generic;
    using System.Drawing;

    public class SsisContainer : SsisTaskItem
    {
        public SsisContainer(IList<SsisItem> owningList, Executable executable, Application application)
            : base(owningList, executable, application)
        {
            // Children starts empty and can be added to, but not replaced, from outside.
            this.Children = new List<SsisItem>();
        }

        public IList<SsisItem> Children
        {
            get;
            private set;
        }

        /// <summary>
        /// HeaderHeight and IsExpanded are plain settable values with no range checks.
        /// </summary>
        public float HeaderHeight
        {
            get;
            set;
        }

        public bool IsExpanded
        {
            get;
            set;
        }

        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
        {
            if (packageRenderer == null)
                throw new ArgumentNullException("packageRenderer");
            
            packageRenderer.RenderContainer(graphics, this);
        }
    }
}
