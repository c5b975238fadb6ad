/*
 * Probes data records and exposes a field index and the probers it holds.
 */
using System.Collections.Generic;
using System.Data;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IProberSet
    {
        void Probe(IDataRecord record);

        int FieldIndex { get; }

        IEnumerable<IProber> Probers { get; }
    }
}
