/*
 * Declares an internal type implementing ISynchronizationProvider that adds no members of its own.
 */
using GarbeNix.CarbonFramework;

namespace GarbeNix.Common.Providers.Ssis2017
{
    internal class SsisSynchronizationProvider : ISynchronizationProvider
    {
    }
}
