/*
 * Base for probers that act as their own emitter. CreateTypedEmitter computes the null share from
 * the collected counts, runs the PrepareEmitter hook and returns this instance, so it must be
 * called after probing and before GenerateValue. GenerateValue returns DBNull at that share and
 * otherwise returns the value from Generate.
 */
using GarbeNix.DataGeneration.Contracts;
using System;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration.Profiling
{
    public abstract class ProberEmitter<T> : Prober<T>, IEmitter<T>
    {
        private Double _nullFactor;

        public abstract T Generate();

        protected ProberEmitter(Guid uniqueId, String name)
            : base(uniqueId, name)
        {
        }

        protected virtual void PrepareEmitter()
        {
        }

        public override IEmitter<T> CreateTypedEmitter()
        {
            _nullFactor = NullCount / ((NullCount + Count) * 1.0);
            PrepareEmitter();

            return this;
        }

        public object GenerateValue()
        {
            if ((_nullFactor > 0.0) && (Gaussian.Random.NextDouble() < _nullFactor))
            {
                return DBNull.Value;
            }
            return Generate();
        }
    }
}
