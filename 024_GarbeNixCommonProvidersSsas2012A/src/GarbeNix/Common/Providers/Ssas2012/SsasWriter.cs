namespace GarbeNix.Common.Providers.Ssas2012
{
    using System;
    using GarbeNix.CarbonFramework;

    /// <summary>
    /// Object writer for SSAS; writing objects is not supported.
    /// </summary>
    internal class SsasWriter : IObjectWriter
    {
        #region Implementation of IObjectWriter

        public void WriteObject(ICarbonObject @object)
        {
            // SSAS targets are read-only here; any write attempt fails immediately.
            throw new NotSupportedException();
        }

        #endregion
    }
}
