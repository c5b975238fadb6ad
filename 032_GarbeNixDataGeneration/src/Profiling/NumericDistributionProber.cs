/*
 * Base for probers of numeric-like types. The supplied converter maps each probed value to a
 * double, which is folded into a running minimum, maximum and sum and into a Welford-style mean
 * and sum of squared deviations. Mean and StandardDeviation are derived from these. The running
 * state is written to and read back from XML attributes so a profile can be saved and restored;
 * subclasses add only the conversions and the emitter.
 */
using System;
using System.Xml.Linq;
using GarbeNix.Common.Helper;

namespace GarbeNix.DataGeneration.Profiling
{
    public abstract class NumericDistributionProber<T> : Prober<T>
    {
        private readonly Func<T, Double> _converter;

        /// <summary>
        /// Running mean used only by the variance update; Mean itself is computed from Sum.
        /// </summary>
        private Double _standardDeviationMean;
        /// <summary>
        /// Sum of squared deviations from the running mean, which is the numerator of the
        /// population variance.
        /// </summary>
        private Double _standardDeviationSum;

        private const String StandardDeviationMeanAttributeName = "standardDeviationMean";
        private const String StandardDeviationSumAttributeName = "standardDeviationSum";
        private const String MinimumAttributeName = "minimum";
        private const String MaximumAttributeName = "maximum";
        private const String SumAttributeName = "sum";


        protected NumericDistributionProber(Func<T, Double> converter, Guid uniqueId, string name)
            : base(uniqueId, name)
        {
            if (converter == null)
            {
                throw new ArgumentNullException("converter");
            }
            _converter = converter;
        }

        protected override bool Probe(T value)
        {
            // Count already includes this value because Prober increments it before calling Probe,
            // so the first value sees Count equal to 1.
            var number = _converter(value);

            // Welford update. For values 2 then 4, the first leaves the mean at 2 and the sum at
            // 0. The second gives delta 2 and mean 3 and adds 2 * (4 - 3) = 2, so
            // StandardDeviation is sqrt(2 / 2) = 1.
            var delta = number - _standardDeviationMean;
            _standardDeviationMean += delta / Count;
            _standardDeviationSum += delta * (number - _standardDeviationMean);
            // The first value seeds both bounds; otherwise the default of 0 would clamp them.
            Minimum = Count == 1 ? number : Math.Min(Minimum, number);
            Maximum = Count == 1 ? number : Math.Max(Maximum, number);
            Sum += number;

            return true;
        }

        public Double Minimum { get; private set; }
        public Double Maximum { get; private set; }
        public Double Sum { get; private set; }

        protected override void ApplyAttributeValues(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            element.Add(_standardDeviationMean.ToXAttribute(StandardDeviationMeanAttributeName),
                        _standardDeviationSum.ToXAttribute(StandardDeviationSumAttributeName),
                        Minimum.ToXAttribute(MinimumAttributeName),
                        Maximum.ToXAttribute(MaximumAttributeName),
                        Sum.ToXAttribute(SumAttributeName));
        }

        protected override void CollectAttributeValues(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            element.ParseChildAttribute(StandardDeviationMeanAttributeName, XAttributeParsers.Double(x => _standardDeviationMean = x));
            element.ParseChildAttribute(StandardDeviationSumAttributeName, XAttributeParsers.Double(x => _standardDeviationSum = x));
            element.ParseChildAttribute(MinimumAttributeName, XAttributeParsers.Double(x => Minimum = x));
            element.ParseChildAttribute(MaximumAttributeName, XAttributeParsers.Double(x => Maximum = x));
            element.ParseChildAttribute(SumAttributeName, XAttributeParsers.Double(x => Sum = x));
        }

        public Double Mean
        {
            get { return Sum / Count; }
        }

        public Double StandardDeviation
        {
            // Population deviation: the sum is divided by Count, not by Count minus one.
            get { return Math.Sqrt(_standardDeviationSum / Count); }
        }
    }
}
