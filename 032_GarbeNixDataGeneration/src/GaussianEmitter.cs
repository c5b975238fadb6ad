/*
 * Produces values of T by sampling a Gaussian built from a numeric prober's mean and standard
 * deviation. Samples outside the observed minimum and maximum are discarded, and each accepted
 * double is mapped to T with the supplied converter. Null output comes from the base Emitter.
 */
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Profiling;
using System;

namespace GarbeNix.DataGeneration
{
    public class GaussianEmitter<T> : Emitter<T>
    {
        private readonly Func<Double, T> _converter;
        private readonly Double _minimum;
        private readonly Double _maximum;
        private readonly Gaussian _gaussian;

        public GaussianEmitter(NumericDistributionProber<T> sourceProber, Func<Double, T> converter)
            : base(sourceProber)
        {
            if (sourceProber == null)
            {
                throw new ArgumentNullException("sourceProber");
            }
            if (converter == null)
            {
                throw new ArgumentNullException("converter");
            }

            _converter = converter;
            _gaussian = new Gaussian(sourceProber.Mean, sourceProber.StandardDeviation);

            _minimum = sourceProber.Minimum;
            _maximum = sourceProber.Maximum;
        }

        public override T Generate()
        {
            var sample = _gaussian.Next();

            // Rejection sampling keeps results within the range seen while probing, at the cost of
            // extra draws when that range is narrow compared with the deviation.
            while ((sample > _maximum) || (sample < _minimum))
            {
                sample = _gaussian.Next();
            }

            return _converter.Invoke(sample);
        }
    }
}
