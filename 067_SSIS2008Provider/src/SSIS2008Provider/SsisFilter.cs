using System;

namespace SSIS2008Provider
{
    public class SsisFilter : GarbeNix.CarbonFramework.FilterProvider
    {
        #region Constructors
        /// <summary>
        /// Creates an instance of the filter for SSIS providers.
        /// </summary>
        public SsisFilter()
            : base(ProviderCompatibilityGroupId)
        {
            AddPropertyFilter("ID", false);
            AddPropertyFilter("StartTime", false);
            AddPropertyFilter("StopTime", false);
        }
        #endregion

        #region Private Members
        /// <summary>
        /// This CompatibilityGroupGuid value comes from the 2008 SSIS Provider. Because the properties are the same
        /// it is ok for those objects to use the filter from the SSIS2008 provider.
        /// </summary>
        private static Guid ProviderCompatibilityGroupId
        {
            get { return SSIS2008CarbonProviderEntry.CompatibilityGroupId; }
        }
        #endregion
    }
}
