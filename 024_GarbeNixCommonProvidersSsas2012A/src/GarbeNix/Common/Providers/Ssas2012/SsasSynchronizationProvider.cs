/*
 * Declares SsasSynchronizationProvider as an ISynchronizationProvider with no members of its own.
 */
using GarbeNix.CarbonFramework;



namespace GarbeNix.Common.Providers.Ssas2012

{
    class SsasSynchronizationProvider : ISynchronizationProvider

    {

    }

}
