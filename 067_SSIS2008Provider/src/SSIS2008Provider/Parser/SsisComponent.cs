using System;
using System.Collections.Generic;
using System.Drawing;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using PackageCrypto;
using GarbeNix.Common.Sql;

namespace SSIS2008Provider.Parser
{
	/// <summary>
	///     Represents a SSIS component.
	/// </summary>
	public class SsisComponent : SsisItem
	{
		/// <summary>
		///     Initializes a new instance of the <see cref="SsisComponent" /> class.
		/// </summary>
		///
		/// <param name="owningList">  The list that owns this component. </param>
		/// <param name="component">   The component. </param>
		/// <param name="application"> The application. </param>
		public SsisComponent(IList<SsisItem> owningList, IDTSComponentMetaData100 component, Application application)
			: base(owningList)
		{
			// Component ID, name and icon are captured once here; later changes to the metadata
			// are not reflected.
			if(component == null)
			{
				throw new ArgumentNullException("component");
			}

			ComponentId = component.ID;
			Name = component.Name;
			Icon = App.SsisIconCache.GetComponentIcon(component, application);
		}

		/// <summary>
		///     Gets the component identifier.
		/// </summary>
		///
		/// <value>
		///     The component.
		/// </value>
		public int ComponentId { get; private set; }

		/// <summary>
		///     Interface function for Accept.
		/// </summary>
		///
		/// <param name="packageRenderer"> The package renderer. </param>
		/// <param name="graphics">        The graphics. </param>
		public override void Accept(IPackageRenderer packageRenderer, Graphics graphics)
		{
			if(packageRenderer == null)
			{
				throw new ArgumentNullException("packageRenderer");
			}

			// Components are drawn as plain nodes with an icon and name; graphics is passed on
			// unchecked, and RenderItem throws if it is null.
			packageRenderer.RenderItem(graphics, this);
		}
	}
}
