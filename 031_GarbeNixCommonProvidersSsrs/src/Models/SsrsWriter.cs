namespace GarbeNix.Common.Providers.Ssrs
{
    using System;
    using GarbeNix.CarbonFramework;

    /// <summary>
    /// The SSRS provider's writer: report servers and report files are only read here.
    /// </summary>
    internal class SsrsWriter : IObjectWriter
    {
        public void WriteObject(ICarbonObject @object)
        {
            throw new NotSupportedException();
        }
    }
}
