using System;
using GarbeNix.CarbonFramework;

namespace GarbeNix.Common.Providers.Ssis2017
{
	/// <summary>
	/// Represents an instance of a SsisFilter.
	/// </summary>
	public class SsisFilter : FilterProvider
	{
		/// <summary>
		/// Provider Compatibility Group Id
		/// </summary>
		private static Guid ProviderCompatibilityGroupId
		{
			// Ties this filter to the compatibility group of the SQL Server 2017 provider entry.
			get { return WellKnownRegister.Providers.Ssis2017.CompatibilityGroupId; }
		}

		public SsisFilter()
			: base(ProviderCompatibilityGroupId)
		{
			// Only the run id, start time and stop time can be filtered on for this provider.
			AddPropertyFilter("ID", false);
            AddPropertyFilter("StartTime", false);
            AddPropertyFilter("StopTime", false);
        }
	}
}
