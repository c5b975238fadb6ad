using System;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.DataGeneration.Helpers
{
    /// <summary>
    /// Provides extensions for <see cref="Random"/>.
    /// </summary>
    public static class RandomExtensions
    {
        /// <summary>
        /// Gets the next <see cref="Boolean"/> value.
        /// </summary>
        /// <param name="random">The <see cref="Random"/> instance from which to pull random numbers.</param>
        /// <returns>A random <see cref="Boolean"/> value</returns>
        public static bool NextBoolean(this Random random)
        {
            if (random == null)
            {
                throw new ArgumentNullException("random");
            }

            // Even numbers give true and odd numbers give false.
            return random.Next() % 2 == 0;
        }

        /// <summary>
        /// Gets the next <see cref="Byte"/> value.
        /// </summary>
        /// <param name="random">The <see cref="Random"/> instance from which to pull random numbers.</param>
        /// <returns>A random <see cref="Byte"/> value</returns>
        public static byte NextByte(this Random random)
        {
            if (random == null)
            {
                throw new ArgumentNullException("random");
            }

            return (byte)(random.Next() % 256);
        }

        /// <summary>
        /// Gets the next <see cref="Byte"/> value.
        /// </summary>
        /// <param name="random">The <see cref="Random"/> instance from which to pull random numbers.</param>
        /// <param name="minValue">The minimum possible value to be returned.</param>
        /// <param name="maxValue">The maximum possible value to be returned.</param>
        /// <returns>A random <see cref="Byte"/> value.</returns>
        public static byte NextByte(this Random random, byte minValue, byte maxValue)
        {
            if (random == null)
            {
                throw new ArgumentNullException("random");
            }

            // If minValue is greater than maxValue the distance is negative; the results are shown
            // only for minValue at most maxValue. For example 10 to 12 gives a distance of 2 and
            // offsets 0, 1 or 2.
            int distance = maxValue - minValue;

            if (distance == 0)
            {
                return minValue;
            }

            // The modulo is slightly biased toward lower offsets because it does not retry.
            int offset = random.Next() % (distance + 1);
            return (byte)(minValue + offset);
        }

        /// <summary>
        /// Gets the next <see cref="DateTime"/> value.
        /// </summary>
        /// <param name="random">The <see cref="Random"/> instance from which to pull random numbers.</param>
        /// <returns>A random <see cref="DateTime"/> value.</returns>
        public static DateTime NextDateTime(this Random random)
        {
            return NextDateTime(random, DateTime.MinValue, DateTime.MaxValue);
        }

        /// <summary>
        /// Gets the next <see cref="DateTime"/> value within a given range.
        /// </summary>
        /// <param name="random">The <see cref="Random"/> instance from which to pull random numbers.</param>
        /// <param name="minValue">The minimum <see cref="DateTime"/> value.</param>
        /// <param name="maxValue">The maximum <see cref="DateTime"/> value.</param>
        /// <returns>A random <see cref="DateTime"/> value within the given range.</returns>
        public static DateTime NextDateTime(this Random random, DateTime minValue, DateTime maxValue)
        {
            return new DateTime(NextLong(random, minValue.Ticks, maxValue.Ticks));
        }

        /// <summary>
        /// Gets the next <see cref="Decimal"/> value within a given range.
        /// </summary>
        /// <param name="random">The <see cref="Random"/> instance from which to pull random numbers.</param>
        /// <param name="minValue">The minimum <see cref="Decimal"/> value.</param>
        /// <param name="maxValue">The maximum <see cref="Decimal"/> value.</param>
        /// <param name="scale">The scale value to use when generating the random value.</param>
        /// <returns>A <see cref="Decimal"/> value that was randomly generated within the given range.</returns>
        public static decimal NextDecimal(this Random random, decimal minValue, decimal maxValue, byte scale)
        {
            if (random == null)
            {
                throw new ArgumentNullException("random");
            }

            if (minValue > maxValue)
            {
                throw new ArgumentOutOfRangeException("minValue");
            }

            if (maxValue == minValue)
            {
                return minValue;
            }

            decimal range;
            try
            {
                // The catch below covers an overflow from subtracting a very negative minimum from
                // a very large maximum.
                range = Math.Abs(maxValue - minValue);
            }
            catch (OverflowException)
            {
                // this happens when min value is a negative number that is really low and max value is a positive number that is really high
                range = decimal.MaxValue;
            }

            decimal result;
            while (true)
            {
                int a = random.Next();
                int b = random.Next();
                int c = random.Next();

                // The three random ints fill the 96-bit mantissa, and the scale moves the decimal
                // point, so a scale of 2 turns 12345 into 123.45.
                decimal testDecimal = new decimal(a, b, c, false, scale);

                try
                {
                    // Adding the remainder can overflow near the edges of the decimal range; the
                    // loop then draws again.
                    result = minValue + (testDecimal % range);
                    break;
                }
                catch (OverflowException)
                {
                    // try again.
                }
            }

            return result;
        }

        /// <summary>
        /// Gets the next <see cref="Double"/> value within a given range.
        /// </summary>
        /// <param name="random">The <see cref="Random"/> instance from which to pull random numbers.</param>
        /// <param name="minValue">The minimum <see cref="Double"/> value.</param>
        /// <param name="maxValue">The maximum <see cref="Double"/> value.</param>
        /// <returns>A <see cref="Double"/> value that was randomly generated within the given range.</returns>
        public static double NextDouble(this Random random, double minValue, double maxValue)
        {
            if (random == null)
            {
                throw new ArgumentNullException("random");
            }

            double result = double.NaN;

            // Draws are repeated until the result is finite, because random bit patterns can
            // decode to NaN or infinity.
            while (double.IsNaN(result) || double.IsInfinity(result))
            {
                result = NextDouble(random, minValue, maxValue, double.MaxValue);
            }

            return result;
        }

        private static double NextDouble(Random random, double minValue, double maxValue, double ceiling)
        {
            if (random == null)
            {
                throw new ArgumentNullException("random");
            }

            if (minValue > maxValue)
            {
                throw new ArgumentOutOfRangeException("minValue");
            }

            // Ranges narrower than Epsilon are treated as a single value.
            if (Math.Abs(minValue - maxValue) < double.Epsilon)
            {
                return minValue;
            }

            double range = Math.Abs(maxValue - minValue);

            var buffer = new byte[8];
            double result;
            double remainder;
            double highMaxValue;
            do
            {
                for (int index = 0; index < 8; index++)
                {
                    buffer[index] = random.NextByte();
                }

                // Random bytes are read as a double, and Abs makes the result non-negative before
                // the modulo.
                result = Math.Abs(BitConverter.ToDouble(buffer, 0));
                remainder = ceiling % range;
                // Draws at or above the largest multiple of range below the ceiling are rejected
                // so that each remainder is equally likely.
                highMaxValue = ceiling - remainder;
            } while (!(Math.Abs(highMaxValue - 0) < double.Epsilon) && !(result < highMaxValue));

            return minValue + result % range;
        }

        /// <summary>
        /// Gets the next <see cref="Single"/> value within a given range.
        /// </summary>
        /// <param name="random">The <see cref="Random"/> instance from which to pull random numbers.</param>
        /// <param name="minValue">The minimum <see cref="Single"/> value.</param>
        /// <param name="maxValue">The maximum <see cref="Single"/> value.</param>
        /// <returns>A <see cref="Single"/> value that was randomly generated within the given range.</returns>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "float", Justification = "Is appropriate.")]
        public static float NextFloat(this Random random, float minValue, float maxValue)
        {
            if (random == null)
            {
                throw new ArgumentNullException("random");
            }

            if (float.IsNaN(minValue) && float.IsNaN(maxValue))
            {
                throw new ArgumentException("The min and max values were Single.NaN.");
            }

            float result = float.NaN;

            while (float.IsNaN(result) || float.IsInfinity(result))
            {
                // The float maximum is used as the ceiling so that draws stay within the float
                // range before narrowing.
                result = (float)NextDouble(random, minValue, maxValue, float.MaxValue);
            }

            return result;
        }

        /// <summary>
        /// Gets the next <see cref="Int64"/> value within a given range.
        /// </summary>
        /// <param name="random">The <see cref="Random"/> instance from which to pull random numbers.</param>
        /// <param name="minValue">The minimum <see cref="Int64"/> value.</param>
        /// <param name="maxValue">The maximum <see cref="Int64"/> value.</param>
        /// <returns>A <see cref="Int64"/> value that was randomly generated within the given range.</returns>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "long", Justification = "Is appropriate.")]
        public static long NextLong(this Random random, long minValue, long maxValue)
        {
            if (random == null)
            {
                throw new ArgumentNullException("random");
            }

            if (minValue > maxValue)
            {
                throw new ArgumentOutOfRangeException("minValue");
            }

            if (minValue == maxValue)
            {
                // When the bounds are equal there is only one possible value.
                return maxValue;
            }

            var range = unchecked((ulong)maxValue - (ulong)minValue);

            byte[] buffer = new byte[8];
            ulong result;
            ulong remainder;
            do
            {
                for (int index = 0; index < 8; index++)
                {
                    buffer[index] = random.NextByte();
                }

                result = BitConverter.ToUInt64(buffer, 0);
                // Rejecting draws above ulong.MaxValue minus remainder removes modulo bias. The
                // maximum value itself is never produced, because result % range is always less
                // than range.
                remainder = ulong.MaxValue % range;
            } while (result > ulong.MaxValue - remainder);

            // The sum is computed in unsigned 64-bit arithmetic, which wraps back to the exact
            // long value within the range.
            return unchecked((long)((ulong)minValue + (result % range)));
        }

        /// <summary>
        /// Gets the next <see cref="Int16"/> value within a given range.
        /// </summary>
        /// <param name="random">The <see cref="Random"/> instance from which to pull random numbers.</param>
        /// <param name="minValue">The minimum <see cref="Int16"/> value.</param>
        /// <param name="maxValue">The maximum <see cref="Int16"/> value.</param>
        /// <returns>A <see cref="Int16"/> value that was randomly generated within the given range.</returns>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "short", Justification = "Is appropriate.")]
        public static short NextShort(this Random random, short minValue, short maxValue)
        {
            if (random == null)
            {
                throw new ArgumentNullException("random");
            }

            int distance = maxValue - minValue;

            if (distance == 0)
            {
                return minValue;
            }

            // The offset can be as large as distance, so maxValue is included in the results.
            int offset = random.Next() % (distance + 1);
            return (short)(minValue + offset);
        }
    }
}
