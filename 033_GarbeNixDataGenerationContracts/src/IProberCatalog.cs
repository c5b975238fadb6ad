/*
 * Exposes the available prober factories for enumeration.
 */
using System.Collections.Generic;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IProberCatalog
    {
        IEnumerable<IProberFactory> Factories { get; }
    }
}
