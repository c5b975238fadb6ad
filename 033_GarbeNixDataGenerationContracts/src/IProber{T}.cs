/*
 * Typed prober fed values or nulls one at a time, which yields a typed emitter.
 */
using GarbeNix.Common.Serialization;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IProber<T> : IProber, IXElementSerializable
    {
        bool ProbeTypedValue(T value);
        void ProbeNullValue();

        IEmitter<T> CreateTypedEmitter();
    }
}
