using GarbeNix.DataGeneration.Contracts;
using System;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration.Profiling
{
    /// <summary>
    /// Statistics are kept as doubles, so Decimal values beyond double precision lose digits while
    /// profiling.
    /// </summary>
    public class DecimalDistributionProber : NumericDistributionProber<Decimal>
    {
        public const String ProberName = "Numeric Distribution (Decimal)";

        public static IProberFactory Factory
        {
            get
            {
                return new ProberFactory(() => new DecimalDistributionProber(),
                                         UniqueTypeId,
                                         ProberName,
                                         ProberDataType);
            }
        }

        public static Guid UniqueTypeId
        {
            get { return new Guid("2548508F-A2FA-49FB-9727-4A18A64DE4B4"); }
        }

        public static Type ProberDataType
        {
            get { return typeof(Decimal); }
        }

        /// <summary>
        /// Each Decimal is widened to double for the running mean and variance.
        /// </summary>
        public DecimalDistributionProber() 
            : base(Convert.ToDouble, UniqueTypeId, ProberName)
        {
        }

        public override IEmitter<Decimal> CreateTypedEmitter()
        {
            // Convert.ToDecimal turns a double sample from the observed range back into a Decimal,
            // keeping only the digits the double holds.
            return new GaussianEmitter<Decimal>(this, Convert.ToDecimal);
        }
    }
}
