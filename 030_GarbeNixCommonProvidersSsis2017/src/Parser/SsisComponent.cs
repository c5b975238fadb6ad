/*
 * Represents one data flow component as a drawable item. The constructor copies the component's ID
 * and name and fetches its 32x32 icon once. Accept hands the item back to the renderer's
 * RenderItem, so it is drawn as a plain node box.
 */
using System;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using System.Drawing;
using GarbeNix.UI.Helper;

namespace GarbeNix.Common.Providers.Ssis2017.Parser {
    public class SsisComponent : SsisItem {
        public int ComponentId { get; private set; }

        public SsisComponent(IList<SsisItem> owningList, IDTSComponentMetaData100 component, Application application) : base(owningList) {
            if(component == null) {
                throw new ArgumentNullException("component");
            }

            this.ComponentId = component.ID;
            this.Name = component.Name;
            this.Icon = SsisImageExtractor.GetComponentIcon32X32(component, application);
        }

        /// <summary>
        /// Double dispatch: the item picks which renderer method applies, and the renderer does the
        /// drawing.
        /// </summary>
        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics) {
            if(packageRenderer == null) {
                throw new ArgumentNullException("packageRenderer");
            }

            packageRenderer.RenderItem(graphics, this);
        }
    }
}
