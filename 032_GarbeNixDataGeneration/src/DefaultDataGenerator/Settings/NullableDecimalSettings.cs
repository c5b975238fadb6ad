namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
	using System;
	using System.ComponentModel;
	using System.ComponentModel.Composition;
	using System.ComponentModel.DataAnnotations;
	using System.Diagnostics.CodeAnalysis;

	using Common.Helper;

	using Contracts;

	using Helpers;

	using Properties;

	using System.Xml.Linq;
	using System.Globalization;
	using Common;

	/// <summary>
	/// Used by <see cref="DataGeneratorColumn" /> to generate numeric data.
	/// </summary>
	[Export(typeof(IDataGeneratorOutputSettings))]
	[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Required class hierarchy.")]
	public class NullableDecimalSettings : NullableRangeBaseSettings<decimal?>
	{
		/// <summary>
		/// The id
		/// </summary>
		private readonly Guid _id = new Guid(SettingsId);

		/// <summary>
		/// The backing field for the <see cref="P:MaxValue" /> property.
		/// </summary>
		private decimal? _maxValue;

		/// <summary>
		/// The backing field for the <see cref="P:MinValue" /> property.
		/// </summary>
		private decimal? _minValue;

		/// <summary>
		/// The identifier of this output settings.
		/// </summary>
		public const string SettingsId = "AF2059D4-AE0F-47FD-ACAC-00775174E945";

		/// <summary>
		/// Initializes a new instance of the <see cref="NullableDecimalSettings" /> class.
		/// </summary>
		public NullableDecimalSettings()
		{
			// All 96 mantissa bits set with scale 0 and positive sign give decimal.MaxValue,
			// 79228162514264337593543950335.
			_maxValue = new decimal(-1, -1, -1, false, 0);
			// The default minimum is zero, so without a column or user input only non-negative
			// values are generated.
			_minValue = decimal.Zero;
		}

		/// <summary>
		/// The indicator of whether data can explicitly generated another type.
		/// </summary>
		[Browsable(false)]
		public override bool CanGenerateExplicitValues
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// The indicator of whether explicit values will be randomly generated, always be the same, or
		/// be an actual generated value.
		/// </summary>
		[Browsable(false)]
		public override bool CanGenerateRandomValues
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// The indicator of whether the generated values can be automatically generated in order,
		/// instead of random.
		/// </summary>
		[Browsable(false)]
		public override bool CanGenerateSequentialValues
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// The identifier of the output type that is related to your feature.
		/// </summary>
		[Browsable(false)]
		public override Guid Id
		{
			get
			{
				return _id;
			}
		}

		/// <summary>
		/// The maximum random value.
		/// </summary>
		/// <value>The maximum random value.</value>
		[Display(ResourceType = typeof(Strings), Name = "MaximumValue")]
		public override decimal? MaxValue
		{
			get
			{
				return _maxValue;
			}

			set
			{
				if (value.Equals(_maxValue))
				{
					return;
				}

				_maxValue = value;
				ValidateValues();

				RaisePropertyChanged();
			}
		}

		/// <summary>
		/// The minimum random value.
		/// </summary>
		/// <value>The minimum random value.</value>
		[Display(ResourceType = typeof(Strings), Name = "MinimumValue")]
		public override decimal? MinValue
		{
			get
			{
				return _minValue;
			}

			set
			{
				// This static Equals boxes both nullables; two nulls or two equal values count as
				// equal, as in MaxValue.
				if (Equals(value, _minValue))
				{
					return;
				}

				_minValue = value;
				ValidateValues();

				RaisePropertyChanged();
			}
		}

		/// <summary>
		/// Creates a deep copy of these settings.
		/// </summary>
		/// <returns>A deep copy of these settings.</returns>
		public override object Clone()
		{
			return new NullableDecimalSettings()
			{
				ExplicitValue = ExplicitValue,
				IsIncludeNullValues = IsIncludeNullValues,
				IsUseExplicitValue = IsUseExplicitValue,
				MaxValue = MaxValue,
				MinValue = MinValue
			};
		}

		/// <summary>
		/// Setup these settings from the <paramref name="element" />.
		/// </summary>
		/// <param name="element">The source of data.</param>
		/// <exception cref="ArgumentNullException">
		/// when parameter <paramref name="element" /> is <c>null</c>.
		/// </exception>
		/// <exception cref="ArgumentException">
		/// when parameter <paramref name="element" /> is not appropriate for these settings
		/// due to the identifier missing.
		/// </exception>
		public override void FromXElement(XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException("element");
			}

			if (element.Name.LocalName == null
				|| element.Name.LocalName != "NullableDecimalSettings")
			{
				throw new ArgumentException(
					string.Format(
					CultureInfo.CurrentCulture,
					Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
					"NullableDecimalSettings"),
					"element");
			}

			var parsedId = Guid.Empty;
			element.ParseChildAttribute(
				"Id",
				XAttributeParsers.Guid(x => parsedId = x));

			if (parsedId != Id)
			{
				throw new ArgumentException(
					string.Format(
					CultureInfo.CurrentCulture,
					Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
					GetType().Name),
					"element");
			}

			element.ParseChildAttribute(
				"IsIncludeNullValues",
				XAttributeParsers.Boolean(x => IsIncludeNullValues = x));

			element.ParseChildAttribute(
				"IsUseExplicitValue",
				XAttributeParsers.Boolean(x => IsUseExplicitValue = x));

			var explicitValue = element.Element("ExplicitValue");
			decimal explicitDecimal;
			if (explicitValue != null
				&& !string.IsNullOrWhiteSpace(explicitValue.Value)
				&& decimal.TryParse(explicitValue.Value, NumberStyles.Number, CultureInfo.InvariantCulture, out explicitDecimal))
			{
				ExplicitValue = explicitDecimal;
			}

			var maxValue = element.Element("MaxValue");
			// TryParse always writes the out argument, so this fallback is never what gets
			// assigned; a failed parse keeps the current MaxValue.
			var max = MaxValue ?? new decimal(-1, -1, -1, false, 0);
			if (maxValue != null
				&& !string.IsNullOrWhiteSpace(maxValue.Value)
				&& decimal.TryParse(maxValue.Value, NumberStyles.Number, CultureInfo.InvariantCulture, out max))
			{
				MaxValue = max;
			}

			var minValue = element.Element("MinValue");
			// The same bits with the sign set give decimal.MinValue.
			var min = MinValue ?? new decimal(-1, -1, -1, true, 0);
			if (minValue != null
				&& !string.IsNullOrWhiteSpace(minValue.Value)
				&& decimal.TryParse(minValue.Value, NumberStyles.Number, CultureInfo.InvariantCulture, out min))
			{
				MinValue = min;
			}
			else if (minValue != null && string.IsNullOrWhiteSpace(minValue.Value))
			{
				MinValue = null;
			}
		}

		/// <summary>
		/// Applies these settings' constraints from a column.
		/// </summary>
		/// <param name="column">The column whose constraints should be included in these settings' constraints.</param>
		/// <exception cref="ArgumentNullException">
		/// when parameter <paramref name="column" /> is <c>null</c>.
		/// </exception>
		public override void ApplyConstraintsFrom(IDataGenerationColumn column)
		{
			if (column == null)
			{
				throw new ArgumentNullException("column");
			}

			IsIncludeNullValues = column.IsNullable;

			if (!column.IsLimitedValues)
			{
				return;
			}

			// The names are swapped: localMax is the column's numeric minimum and localMin its
			// numeric maximum.
			var localMax = Convert.ToDecimal(column.NumericMinLimit);
			var localMin = Convert.ToDecimal(column.NumericMaxLimit);

			if (localMax > MinValue)
			{
				MinValue = localMax;
			}

			if (localMin < MaxValue)
			{
				MaxValue = localMin;
			}
		}

		/// <summary>
		/// Generates output typed as <see cref="decimal?" />.
		/// </summary>
		/// <returns>Output typed as <see cref="decimal?" />.</returns>
		[SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "No result needed here.")]
		public override decimal? GenerateTypeOutput()
		{
			if (IsUseExplicitValue)
			{
				return ExplicitValue;
			}

			decimal max;
			decimal min;

			if (DataGenerationColumn != null && DataGenerationColumn.NumericPrecision > 0)
			{
				// The integer-digit count is precision minus scale, so the bound is ten to that
				// power; for precision 5, scale 2 this is 10^3 = 1000.
				var maxed = DataGenerationColumn.NumericScale < 1
					? Math.Pow(10.0, DataGenerationColumn.NumericPrecision)
					: Math.Pow(10.0, DataGenerationColumn.NumericPrecision - DataGenerationColumn.NumericScale);

				var step = DataGenerationColumn.NumericScale > 0
					? new decimal(1, 0, 0, false, (byte)Math.Min(DataGenerationColumn.NumericScale, 28))
					: decimal.One;

				// A bound of exactly 1 means no integer digits, e.g. precision 2, scale 2, so the
				// range is fixed to 0 to one unit of the last decimal place below 1.
				if (Math.Abs(maxed - 1.0) < double.Epsilon)
				{
					max = decimal.One - step;
					min = decimal.Zero;
				}
				else
				{
					// One unit of the last decimal place is subtracted to get the largest storable
					// value; for precision 5, scale 2, max = 1000 - 0.01 = 999.99 and min =
					// -999.99. With scale 0 and precision 3, max = 999 and min = -999.
					// The bound is computed in decimal; beyond what decimal can hold the decimal
					// limit is used, and the fraction is dropped when it would not fit exactly.
					var digits = DataGenerationColumn.NumericScale < 1
						? DataGenerationColumn.NumericPrecision
						: DataGenerationColumn.NumericPrecision - DataGenerationColumn.NumericScale;
					var whole = digits >= 29 ? decimal.MaxValue : PowerOfTen(Convert.ToInt32(digits)) - decimal.One;
					max = digits >= 29 || digits + DataGenerationColumn.NumericScale > 28 ? whole : whole + (decimal.One - step);
					min = -max;
				}

				if (MaxValue != null)
				{
					// The user range is intersected with the precision range: the smaller maximum
					// and the larger minimum win.
					max = MaxValue.Value > max ? max : MaxValue.Value;
				}

				if (MinValue != null)
				{
					min = MinValue.Value < min ? min : MinValue.Value;
				}

				// If the user range lies wholly outside what the column can store, min collapses
				// to max so generation still has a valid single-point range.
				if (min > max)
				{
					min = max;
				}
			}
			else
			{
				max = MaxValue ?? new decimal(-1, -1, -1, false, 0);
				min = MinValue ?? new decimal(-1, -1, -1, true, 0);
			}

			// The column's stored limits are doubles, so the comparison is made in double and the
			// limit is converted back to decimal only when it wins.
			var localMax = DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues
				? max
				: (double)max > DataGenerationColumn.NumericMaxLimit ? (decimal)DataGenerationColumn.NumericMaxLimit : max;

			var localMin = DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues
				? min
				: (double)min < DataGenerationColumn.NumericMinLimit ? (decimal)DataGenerationColumn.NumericMinLimit : min;

			// Without a column scale the generated scale is random up to 18 places; otherwise it
			// is capped at the column's scale so values fit the column.
			var scale = DataGenerationColumn == null || DataGenerationColumn.NumericScale < 1
				? Random.NextByte(0, 18)
				: Random.NextByte(0, (byte)DataGenerationColumn.NumericScale);

			return Random.NextDecimal(localMin, localMax, scale);
		}

		/// <summary>
		/// Computes ten to the given non-negative power as a decimal.
		/// </summary>
		/// <param name="exponent">The power of ten.</param>
		/// <returns>Ten to the power of <paramref name="exponent" />.</returns>
		private static decimal PowerOfTen(int exponent)
		{
			var result = decimal.One;
			for (var i = 0; i < exponent; i++)
			{
				result *= 10m;
			}

			return result;
		}

		/// <summary>
		/// Outputs these settings as an <see cref="XElement" />.
		/// </summary>
		/// <returns>These output settings as an <see cref="XElement" />.</returns>
		public override XElement ToXElement()
		{
			return new XElement(
				"NullableDecimalSettings",
				XAttributeProducers.ToXAttribute(Id, "Id"),
				XAttributeProducers.ToXAttribute(IsIncludeNullValues, "IsIncludeNullValues"),
				XAttributeProducers.ToXAttribute(IsUseExplicitValue, "IsUseExplicitValue"),
				new XElement("ExplicitValue", ExplicitValue == null ? string.Empty : ExplicitValue.Value.ToString(CultureInfo.InvariantCulture)),
				new XElement("MaxValue", MaxValue == null ? string.Empty : MaxValue.Value.ToString(CultureInfo.InvariantCulture)),
				new XElement("MinValue", MinValue == null ? string.Empty : MinValue.Value.ToString(CultureInfo.InvariantCulture)));
		}

		/// <summary>
		/// Validates the maximum value.
		/// </summary>
		protected override void ValidateMaxValue()
		{
			RemoveError("MaxValue");
			// A bound fails validation if it crosses the other bound or, for a limited column,
			// lies outside the column's numeric limit; a null bound is never flagged.
			if ((MaxValue != null && MinValue != null && MaxValue < MinValue)
				|| (DataGenerationColumn != null && DataGenerationColumn.IsLimitedValues && MaxValue != null && MaxValue > (decimal)DataGenerationColumn.NumericMaxLimit))
			{
				AddError("MaxValue", Strings.MaxValueArgumentMessage);
			}
		}

		/// <summary>
		/// Validates the minimum value.
		/// </summary>
		protected override void ValidateMinValue()
		{
			RemoveError("MinValue");
			if ((MinValue != null && MaxValue != null && MinValue > MaxValue)
				|| (DataGenerationColumn != null && DataGenerationColumn.IsLimitedValues && MinValue != null && MinValue < (decimal)DataGenerationColumn.NumericMinLimit))
			{
				AddError("MinValue", Strings.MinValueArgumentMessage);
			}
		}
	}
}
