/*
 * Profiles Int64 columns by converting each value to double for the numeric statistics. It emits
 * range-limited Gaussian samples converted back with Convert.ToInt64, which rounds to the nearest
 * integer (ties to even) rather than truncating. Factory exposes the prober with its fixed type
 * id, display name and Int64 as its data type.
 */
using System;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration.Profiling
{
    public class LongDistributionProber : NumericDistributionProber<Int64>
    {
        public const String ProberName = "Numeric Distribution (64-bit Integer)";
        
        public static IProberFactory Factory
        {
            get
            {
                return new ProberFactory(() => new LongDistributionProber(),
                                         UniqueTypeId,
                                         ProberName,
                                         ProberDataType);
            }
        }

        public static Guid UniqueTypeId
        {
            get { return new Guid("4C28089D-8965-4884-BB63-370B4C1CE2A7"); }
        }

        public static Type ProberDataType
        {
            get { return typeof(Int64); }
        }

        public LongDistributionProber()
            : base(Convert.ToDouble, UniqueTypeId, ProberName)
        {
        }

        public override IEmitter<Int64> CreateTypedEmitter()
        {
            return new GaussianEmitter<Int64>(this, Convert.ToInt64);
        }
    }
}
