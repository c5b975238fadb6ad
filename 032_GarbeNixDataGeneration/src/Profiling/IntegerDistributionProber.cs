/*
 * Profiles Int32 columns by converting each value to double for the numeric statistics. It emits
 * range-limited Gaussian samples converted back with Convert.ToInt32, which rounds to the nearest
 * integer (ties to even) rather than truncating. Factory exposes the prober with its fixed type
 * id, display name and Int32 as its data type.
 */
using GarbeNix.DataGeneration.Contracts;
using System;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration.Profiling
{
    public class IntegerDistributionProber : NumericDistributionProber<Int32>
    {
        public const String ProberName = "Numeric Distribution (32-bit Integer)";

        public static IProberFactory Factory
        {
            get
            {
                return new ProberFactory(() => new IntegerDistributionProber(),
                                         UniqueTypeId,
                                         ProberName,
                                         ProberDataType);
            }
        }

        public static Guid UniqueTypeId
        {
            get { return new Guid("D02D7C4F-DF3C-452E-A015-B5BE102DDFFB"); }
        }

        public static Type ProberDataType
        {
            get { return typeof(Int32); }
        }

        public IntegerDistributionProber() 
            : base(Convert.ToDouble, UniqueTypeId, ProberName)
        {
        }

        public override IEmitter<Int32> CreateTypedEmitter()
        {
            return new GaussianEmitter<Int32>(this, Convert.ToInt32);
        }
    }
}
