using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace GarbeNix.LegiTest.DataComparison.Aggregation
{
    /// <summary>
    /// Creates the aggregators of numeric columns. An aggregator takes the cell values one by one
    /// (null and DBNull are skipped) and gives its aggregate as a double, or null when no value came.
    /// </summary>
    public static class AggregatorFactory
    {
        private static readonly HashSet<Type> NumericTypes = new HashSet<Type>
            {
                typeof(byte), typeof(sbyte), typeof(short), typeof(ushort), typeof(int), typeof(uint),
                typeof(long), typeof(ulong), typeof(float), typeof(double), typeof(decimal)
            };

        public static bool CanHandleType(Type type)
        {
            return type != null && NumericTypes.Contains(type);
        }

        public static IAggregator Create(AggregationType aggregationType)
        {
            switch (aggregationType)
            {
                case AggregationType.Min:
                    return new ValueListAggregator(values => values.Count == 0 ? (double?)null : values.Min());
                case AggregationType.Max:
                    return new ValueListAggregator(values => values.Count == 0 ? (double?)null : values.Max());
                case AggregationType.Sum:
                    return new ValueListAggregator(values => values.Count == 0 ? (double?)null : values.Sum());
                case AggregationType.Average:
                    return new ValueListAggregator(values => values.Count == 0 ? (double?)null : values.Average());
                case AggregationType.Count:
                    return new ValueListAggregator(values => values.Count);
                case AggregationType.CountDistinct:
                    return new ValueListAggregator(values => values.Distinct().Count());
                default:
                    throw new ArgumentOutOfRangeException("aggregationType");
            }
        }

        private sealed class ValueListAggregator : IAggregator
        {
            private readonly List<double> _values = new List<double>();
            private readonly Func<List<double>, double?> _aggregate;

            public ValueListAggregator(Func<List<double>, double?> aggregate)
            {
                _aggregate = aggregate;
            }

            public void Add(object value)
            {
                if (value != null && value != DBNull.Value)
                {
                    _values.Add(Convert.ToDouble(value, CultureInfo.InvariantCulture));
                }
            }

            public double? Result
            {
                get { return _aggregate(_values); }
            }
        }
    }

    /// <summary>
    /// Aggregates the values of one column.
    /// </summary>
    public interface IAggregator
    {
        void Add(object value);

        double? Result { get; }
    }
}
