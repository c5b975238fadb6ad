/*
 * Base for value emitters that reproduce a profiled column's null rate. The constructor derives
 * the share of nulls from the source prober's counts, and GenerateValue returns DBNull at that
 * rate before handing off to the subclass's Generate.
 */
using System;
using GarbeNix.DataGeneration.Contracts;

namespace GarbeNix.DataGeneration
{
    public abstract class Emitter<T> : IEmitter<T>
    {
        private readonly Double _nullFactor;


        protected Emitter(IProber sourceProber)
        {
            if (sourceProber == null)
            {
                throw new ArgumentNullException("sourceProber");
            }
            // For example, 5 nulls and 15 values give 5 / 20 = 0.25; the 1.0 factor forces
            // floating-point division.
            _nullFactor = sourceProber.NullCount / ((sourceProber.NullCount + sourceProber.Count) * 1.0);
        }

        public object GenerateValue()
        {
            if ((_nullFactor > 0.0) && (Gaussian.Random.NextDouble() < _nullFactor))
            {
                return DBNull.Value;
            }
            return Generate();
        }

        public abstract T Generate();
    }
}
