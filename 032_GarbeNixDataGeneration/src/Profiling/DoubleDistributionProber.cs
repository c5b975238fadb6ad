/*
 * Profiles Double columns with identity conversions in both directions. Values enter the numeric
 * statistics unchanged, and emitted values are the range-limited Gaussian samples themselves.
 * Factory exposes the prober with its fixed type id, display name and Double as its data type,
 * building a new factory on every access.
 */
using GarbeNix.DataGeneration.Contracts;
using System;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration.Profiling
{
    public class DoubleDistributionProber : NumericDistributionProber<Double>
    {
        public const String ProberName = "Numeric Distribution (64-bit Floating Point Number)";

        public static IProberFactory Factory
        {
            get
            {
                return new ProberFactory(() => new DoubleDistributionProber(),
                                         UniqueTypeId,
                                         ProberName,
                                         ProberDataType);
            }
        }

        public static Guid UniqueTypeId
        {
            get { return new Guid("F59CFA9D-029E-4F25-9959-970B883ECFBF"); }
        }

        public static Type ProberDataType
        {
            get { return typeof(Double); }
        }

        public DoubleDistributionProber() 
            : base(x => x, UniqueTypeId, ProberName)
        {
        }

        public override IEmitter<Double> CreateTypedEmitter()
        {
            return new GaussianEmitter<Double>(this, x => x);
        }
    }
}
