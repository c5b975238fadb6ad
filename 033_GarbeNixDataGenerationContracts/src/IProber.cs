/*
 * A named, serializable prober that records a count and a null count for a compatible type and
 * produces an emitter.
 */
using System;
using GarbeNix.Common.Serialization;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IProber : IXElementSerializable
    {
        string Name { get; }

        int Count { get; }

        int NullCount { get; }
        
        System.Guid ProberTypeId { get; }
        
        Type CompatibleType { get; }

        IEmitter CreateEmitter();
    }
}
