/*
 * Profiles boolean values by turning each into 1.0 or 0.0 for the shared numeric base, then emits
 * doubles that are turned back into booleans. The static factory pairs a constructor delegate with
 * the fixed identifier, display name and data type.
 */
using System;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration.Profiling
{
    public class BoolDistributionProber : NumericDistributionProber<bool>
    {
        public const string ProberName = "Numeric Distribution (Boolean)";

        public static IProberFactory Factory
        {
            get
            {
                return new ProberFactory(() => new BoolDistributionProber(),
                    UniqueTypeId, ProberName, ProberDataType);
            }
        }

        public static Guid UniqueTypeId
        {
            get { return new Guid("B3828CD5-0A58-4917-8635-F1F670640921"); }
        }

        public static Type ProberDataType
        {
            get { return typeof (bool); }
        }

        public BoolDistributionProber()
            : base(Convert.ToDouble, UniqueTypeId, ProberName)
        {
        }

        public override IEmitter<bool> CreateTypedEmitter()
        {
            // Doubles are split at 0.5, so 0.49 gives false and 0.5 gives true.
            return new GaussianEmitter<bool>(this, x => x >= 0.5);
        }
    }
}
