/*
 * A base for package items built from a runtime object. It takes an icon from the shared icon
 * cache and, when the object has an IDTSName, its name and GUID id.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Runtime;
using PackageCrypto;

namespace SSIS2008Provider.Parser
{
    public class SsisTaskItem : SsisItem
    {
        public SsisTaskItem(IList<SsisItem> owningList, object baseItem, Application application)
            : base(owningList)
        {
            Icon = App.SsisIconCache.GetTaskIcon(baseItem, application);
            IDTSName idtsName = baseItem as IDTSName;
            if (null != idtsName)
            {   
                Guid guid;
                // An ID that is not a GUID becomes Guid.Empty instead of throwing. Objects without
                // an IDTSName get an empty id and name.
                Id = Guid.TryParse(idtsName.ID, out guid) ? guid : Guid.Empty;
                Name = idtsName.Name;
            }
            else
            {
                Id = Guid.Empty;
                Name = String.Empty;
            }
        }

        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
        {
            if (packageRenderer == null)
                throw new ArgumentNullException("packageRenderer");

            packageRenderer.RenderItem(graphics, this);
        }
    }
}
