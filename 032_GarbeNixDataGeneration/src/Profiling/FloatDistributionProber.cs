using GarbeNix.DataGeneration.Contracts;
using System;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration.Profiling
{
    public class FloatDistributionProber : NumericDistributionProber<Single>
    {
        public const String ProberName = "Numeric Distribution (32-bit Floating Point Number)";

        public static IProberFactory Factory
        {
            get
            {
                return new ProberFactory(() => new FloatDistributionProber(),
                                         UniqueTypeId,
                                         ProberName,
                                         ProberDataType);
            }
        }

        public static Guid UniqueTypeId
        {
            get { return new Guid("B6562A98-135F-46F7-9CC1-4F08613175FD"); }
        }

        public static Type ProberDataType
        {
            get { return typeof(Single); }
        }

        public FloatDistributionProber() 
            : base(Convert.ToDouble, UniqueTypeId, ProberName)
        {
        }

        public override IEmitter<Single> CreateTypedEmitter()
        {
            return new GaussianEmitter<Single>(this, Convert.ToSingle);
        }
    }
}
