/*
 * Wraps one data-flow component's metadata as a drawable item. It copies the component's ID and
 * name and resolves its icon through SsisIconCache, then hands drawing to the renderer's
 * RenderItem.
 */
namespace GarbeNix.Common.Providers.Ssis2012.Parser
{
    using App;
    using Microsoft.SqlServer.Dts;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime;
    using GarbeNix.Common.Helper;
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    
    public class SsisComponent : SsisItem
    {
        public SsisComponent(
            IList<SsisItem> owningList,
            IDTSComponentMetaData100 component,
            Application application)
            : base(owningList)
        {
            // A null component is rejected before any field is read.
            if (component == null)
                throw new ArgumentNullException("component");
            
            this.ComponentId = component.ID;
            this.Name = component.Name;
            // The icon may be null when no installed component matches, or the bundled
            // unknown-component image when a match has no loadable icon.
            this.Icon = SsisIconCache.GetComponentIcon(component, application);
        }

        public int ComponentId
        {
            get;
            private set;
        }

        /// <summary>
        /// A null renderer throws; graphics is passed through unchecked.
        /// </summary>
        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
        {
            if (packageRenderer == null)
                throw new ArgumentNullException("packageRenderer");
            
            packageRenderer.RenderItem(graphics, this);
        }
    }
}
