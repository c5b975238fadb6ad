/*
 * Default concrete diagram item for package executables. The constructor fetches the icon from the
 * icon cache for the base object and application, then copies id and name when the object exposes
 * IDTSName. Accept draws it through the renderer's generic RenderItem call.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using App;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.Common.Providers.Ssis2012.Parser
{
    public class SsisTaskItem : SsisItem
    {
        #region Constructors

        public SsisTaskItem(IList<SsisItem> owningList, object baseItem, Application application)
            : base(owningList)
        {
            Icon = SsisIconCache.GetTaskIcon(baseItem, application);

            var named = baseItem as IDTSName;
            if (named != null)
            {
                Guid id;
                // An ID string that is not a valid GUID gives Guid.Empty instead of throwing.
                Id = Guid.TryParse(named.ID, out id) ? id : Guid.Empty;
                Name = named.Name;
            }
            else
            {
                Id = Guid.Empty;
                // Unnamed objects get an empty string, not null, so Name is never null here.
                Name = string.Empty;
            }
        }

        #endregion

        #region Methods

        #region Public Methods

        public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
        {
            if (packageRenderer == null)
            {
                throw new ArgumentNullException("packageRenderer");
            }

            packageRenderer.RenderItem(graphics, this);
        }

        #endregion

        #endregion
    }
}
