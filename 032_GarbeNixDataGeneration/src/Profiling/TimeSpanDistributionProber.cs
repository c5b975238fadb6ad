/*
 * Specializes the numeric distribution prober for TimeSpan values by probing each span's tick
 * count and building new spans from Gaussian-drawn tick values.
 */
namespace GarbeNix.DataGeneration.Profiling
{
	using System;
	using Contracts;
	using Factories;

	public class TimeSpanDistributionProber : NumericDistributionProber<TimeSpan>
	{
		public const string ProberName = "Numeric Distribution (Timespan)";

		public static IProberFactory Factory
		{
			get { return new ProberFactory(() => new TimeSpanDistributionProber(), UniqueTypeId, ProberName, ProberDataType); }
		}

		public static Guid UniqueTypeId
		{
			get { return new Guid("F0FE3BD2-5A43-4A6D-8120-1C26683AD6EB"); }
		}

		public static Type ProberDataType
		{
			get { return typeof(TimeSpan); }
		}

		/// <summary>
		/// Ticks convert implicitly from long to double, so each span is probed as its count of
		/// 100-nanosecond ticks.
		/// </summary>
		public TimeSpanDistributionProber()
			: base(x => x.Ticks, UniqueTypeId, ProberName)
		{
		}

		public override IEmitter<TimeSpan> CreateTypedEmitter()
		{
			// The cast to long truncates toward zero, so a drawn 1234.9 becomes a span of 1234
			// ticks.
			return new GaussianEmitter<TimeSpan>(this, y => new TimeSpan((long) y));
		}
	} // TimeSpanDistributionProber
} // GarbeNix.DataGeneration.Profiling
