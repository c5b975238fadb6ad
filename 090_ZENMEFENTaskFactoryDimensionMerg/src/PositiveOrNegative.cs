/*
 * Static helpers that classify an int by its sign, with zero treated as neither positive nor
 * negative.
 */
namespace ZENMEFEN.TaskFactory.DimensionMerge
{
	public class PositiveOrNegative
	{
		public enum Sign : int
		{
			Positive,	// Positive number.
			Negative,	// Negative number.
			None,		// Zero.
		}

		public static bool IsPositive( int number )
		{
			return number > 0;
		}

		public static bool IsNegative( int number )
		{
			return number < 0;
		}

		/// <summary>
		/// Tests for negative first, then positive, so zero falls through to Sign.None; for
		/// example, -5 gives Negative, 7 gives Positive and 0 gives None.
		/// </summary>
		public static PositiveOrNegative.Sign GetSign( int number )
		{
			if ( number < 0 )
				return PositiveOrNegative.Sign.Negative;
			else if ( number > 0 )
				return PositiveOrNegative.Sign.Positive;
			else
				return PositiveOrNegative.Sign.None;
		}
	}
}
