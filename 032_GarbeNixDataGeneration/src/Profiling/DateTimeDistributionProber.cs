/*
 * Profiles DateTime columns by their tick counts: probing feeds Ticks to the numeric statistics.
 * The emitter truncates each Gaussian sample to a long and builds a DateTime from it, so generated
 * values stay between the earliest and latest observed instants. Factory registers it with a fixed
 * type id, a name and DateTime as its data type.
 */
using System;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration.Profiling
{
    public class DateTimeDistributionProber : NumericDistributionProber<DateTime>
    {
        public const String ProberName = "Numeric Distribution (Date/Time)";

        public static IProberFactory Factory
        {
            get
            {
                return new ProberFactory(() => new DateTimeDistributionProber(),
                                         UniqueTypeId,
                                         ProberName,
                                         ProberDataType);
            }
        }

        public static Guid UniqueTypeId
        {
            get { return new Guid("E1580FD3-0EBC-4F43-9D56-52FF40BA7102"); }
        }

        public static Type ProberDataType
        {
            get { return typeof(DateTime); }
        }

        public DateTimeDistributionProber()
            : base(x => x.Ticks, UniqueTypeId, ProberName)
        {
        }

        public override IEmitter<DateTime> CreateTypedEmitter()
        {
            return new GaussianEmitter<DateTime>(this, x => new DateTime((long) x));
        }
    }
}
