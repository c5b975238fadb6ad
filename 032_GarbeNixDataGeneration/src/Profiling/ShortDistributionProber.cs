/*
 * Specializes the numeric distribution prober for 16-bit integers: values are widened to double
 * for probing, and a Gaussian emitter converts generated doubles back to short.
 */
namespace GarbeNix.DataGeneration.Profiling
{
	using System;
	using Contracts;
	using Factories;

	public class ShortDistributionProber : NumericDistributionProber<short>
	{
		public const string ProberName = "Numeric Distribution (16-bit Integer)";

		public static IProberFactory Factory
		{
			get { return new ProberFactory(() => new ShortDistributionProber(), UniqueTypeId, ProberName, ProberDataType); }
		}

		public static Guid UniqueTypeId
		{
			get { return new Guid("CE43B98D-D28C-433B-BFA6-DBDB72AF6578"); }
		}

		public static Type ProberDataType
		{
			get { return typeof(short); }
		}

		public ShortDistributionProber()
			: base(Convert.ToDouble, UniqueTypeId, ProberName)
		{}

		public override IEmitter<short> CreateTypedEmitter()
		{
			// Convert.ToInt16 rounds to the nearest integer, so 12.6 becomes 13, and throws
			// OverflowException outside the short range.
			return new GaussianEmitter<short>(this, Convert.ToInt16);
		}
	} // ShortDistributionProber
} // GarbeNix.DataGeneration.Profiling
