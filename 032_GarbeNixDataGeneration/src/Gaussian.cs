/*
 * Draws normally distributed doubles with the Marsaglia polar method and caches the second deviate
 * of each accepted pair for the next call. The static Random is shared with the emitters, which
 * use it for their null decisions.
 */
using System;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration
{
    public class Gaussian
    {
        private readonly Double _mean;
        private readonly Double _standardDeviation;

        private Boolean _hasDeviate;
        private Double _storedDeviate;
        
        internal static readonly Random Random = new Random();

        public Gaussian(Double mean, Double standardDeviation)
        {
            _mean = mean;
            _standardDeviation = standardDeviation;

            if (standardDeviation < 0)
            {
                throw new ArgumentOutOfRangeException("standardDeviation", Strings.Gaussian_Gaussian_Must_be_greater_than_or_equal_to_zero_);
            }
        }

        public Double Next()
        {
            // A deviation of zero returns the mean every time and makes no random draws.
            if (_standardDeviation <= 0.0)
            {
                return _mean;
            }
            if (_hasDeviate)
            {
                _hasDeviate = false;
                return (_storedDeviate * _standardDeviation) + _mean;
            }
            // Picks a point uniformly in the square until it lies strictly inside the unit circle
            // and off the origin, since Log(0) would be infinite.
            Double x, y, r;
            do
            {
                x = (2.0 * Random.NextDouble()) - 1.0;
                y = (2.0 * Random.NextDouble()) - 1.0;
                r = (x * x) + (y * y);
            } while ((r >= 1.0) || (Math.Abs(r - 0.0) < Double.Epsilon));

            // With x = 0.3 and y = 0.4: r = 0.25, d = sqrt(-2 ln 0.25 / 0.25) ≈ 3.33, so the
            // deviates are about 1.0 and 1.33. With mean 10 and deviation 2, this call returns
            // about 12.0 and the next call about 12.67.
            var d = Math.Sqrt(-2.0 * Math.Log(r) / r);

            _storedDeviate = y * d;
            _hasDeviate = true;

            return (x * d * _standardDeviation) + _mean;
        }
    }
}
