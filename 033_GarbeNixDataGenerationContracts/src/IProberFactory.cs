/*
 * Describes one kind of prober and holds a delegate that creates new instances.
 */
using System;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IProberFactory
    {
        Func<IProber> Create { get; }

        Guid UniqueTypeId { get; }

        string Name { get; }

        Type CompatibleType { get; }
    }
}
