namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
	using System;
	using System.ComponentModel;
	using System.ComponentModel.Composition;
	using System.ComponentModel.DataAnnotations;

	using Common.Helper;

	using Contracts;

	using Helpers;

	using Properties;

	using System.Xml.Linq;
	using System.Globalization;
	using Common;

	/// <summary>
	/// Used by <see cref="DataGeneratorColumn" /> to generate DateTime data.
	/// </summary>
	[Export(typeof(IDataGeneratorOutputSettings))]
	public class NullableDateTimeSettings : NullableRangeBaseSettings<DateTime?>
	{
		/// <summary>
		/// The id
		/// </summary>
		private readonly Guid _id = new Guid(SettingsId);

		/// <summary>
		/// The backing field for the <see cref="P:MaxValue" /> property.
		/// </summary>
		private DateTime? _maxValue;

		/// <summary>
		/// The backing field for the <see cref="P:MinValue" /> property.
		/// </summary>
		private DateTime? _minValue;

		/// <summary>
		/// The identifier of this output settings.
		/// </summary>
		public const string SettingsId = "1097CB1A-9947-460B-8692-812EDF0984FD";

		/// <summary>
		/// Initializes a new instance of the <see cref="NullableDateTimeSettings" /> class.
		/// </summary>
		public NullableDateTimeSettings()
		{
			// The range starts as the whole DateTime span, so a fresh instance produces any date
			// until a column or the user narrows it.
			_maxValue = DateTime.MaxValue;
			_minValue = DateTime.MinValue;
			// Subscribing to its own change event lets a newly assigned column reset the range and
			// explicit value to that column's limits.
			PropertyChanged += OnPropertyChanged;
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
		public override DateTime? MaxValue
		{
			get
			{
				return _maxValue;
			}

			set
			{
				// Equal values return early so ValidateValues runs and PropertyChanged is raised
				// only on a real change.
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
		public override DateTime? MinValue
		{
			get
			{
				return _minValue;
			}

			set
			{
				if (value.Equals(_minValue))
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
			return new NullableDateTimeSettings()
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

			// The element name is checked before the Id so XML written by another settings type is
			// rejected without reading its attributes.
			if (element.Name.LocalName == null
				|| element.Name.LocalName != "NullableDateTimeSettings")
			{
				throw new ArgumentException(
					string.Format(
					CultureInfo.CurrentCulture,
					Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
					"NullableDateTimeSettings"),
					"element");
			}

			var parsedId = Guid.Empty;
			element.ParseChildAttribute(
				"Id",
				XAttributeParsers.Guid(x => parsedId = x));

			// A missing Id attribute leaves parsedId as Guid.Empty, which fails this check because
			// Id is built from SettingsId.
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
			DateTime explicitDate;
			if (explicitValue != null
				&& !string.IsNullOrWhiteSpace(explicitValue.Value)
				&& DateTime.TryParse(explicitValue.Value, CultureInfo.InvariantCulture, DateTimeStyles.None, out explicitDate))
			{
				ExplicitValue = explicitDate;
			}

			var maxValue = element.Element("MaxValue");
			// TryParse always writes its out argument, so this seed is discarded; the setter is
			// only reached when parsing succeeds, otherwise the current MaxValue stays.
			var max = MaxValue ?? DateTime.MaxValue;
			if (maxValue != null
				&& !string.IsNullOrWhiteSpace(maxValue.Value)
				&& DateTime.TryParse(maxValue.Value, CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal, out max))
			{
				MaxValue = max;
			}

			// MinValue is read after MaxValue, and each setter validates the pair, so a transient
			// min-greater-than-max error can appear between the two assignments.
			var minValue = element.Element("MinValue");
			var min = MinValue ?? DateTime.MinValue;
			if (minValue != null
				&& !string.IsNullOrWhiteSpace(minValue.Value)
				&& DateTime.TryParse(minValue.Value, CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal, out min))
			{
				MinValue = min;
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

			// The names are swapped: localMax holds the column's minimum limit and localMin its
			// maximum, so the range is narrowed from both ends to fit inside the column.
			var localMax = column.DateTimeMinLimit;
			var localMin = column.DateTimeMaxLimit;

			// Comparing with a null MinValue is false under lifted operators, so a null bound is
			// left null here.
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
		/// Generates output typed as <see cref="DateTime?" />.
		/// </summary>
		/// <returns>Output typed as <see cref="DateTime?" />.</returns>
		public override DateTime? GenerateTypeOutput()
		{
			if (IsUseExplicitValue)
			{
				return ExplicitValue;
			}

			var max = MaxValue ?? DateTime.MaxValue;
			var min = MinValue ?? DateTime.MinValue;

			// The column limits are applied again at generation time, so values stay inside the
			// column even if MinValue or MaxValue were set outside it afterwards.
			var localMax = DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues
				? max
				: max > DataGenerationColumn.DateTimeMaxLimit ? DataGenerationColumn.DateTimeMaxLimit : max;

			var localMin = DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues
				? min
				: min < DataGenerationColumn.DateTimeMinLimit ? DataGenerationColumn.DateTimeMinLimit : min;

			return Random.NextDateTime(localMin, localMax);
		}

		/// <summary>
		/// Outputs these settings as an <see cref="XElement" />.
		/// </summary>
		/// <returns>These output settings as an <see cref="XElement" />.</returns>
		public override XElement ToXElement()
		{
			return new XElement(
				"NullableDateTimeSettings",
				XAttributeProducers.ToXAttribute(Id, "Id"),
				XAttributeProducers.ToXAttribute(IsIncludeNullValues, "IsIncludeNullValues"),
				XAttributeProducers.ToXAttribute(IsUseExplicitValue, "IsUseExplicitValue"),
				new XElement("ExplicitValue", ExplicitValue == null ? string.Empty : ExplicitValue.Value.ToString(CultureInfo.InvariantCulture)),
				new XElement("MaxValue", MaxValue == null ? string.Empty : MaxValue.Value.ToUniversalTime().ToString(CultureInfo.InvariantCulture)),
				new XElement("MinValue", MinValue == null ? string.Empty : MinValue.Value.ToUniversalTime().ToString(CultureInfo.InvariantCulture)));
		}

		/// <summary>
		/// Handles the <see cref="INotifyPropertyChanged.PropertyChanged"/> event of these settings.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The <see cref="PropertyChangedEventArgs"/> instance containing the event data.</param>
		private void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e == null || string.IsNullOrWhiteSpace(e.PropertyName))
			{
				return;
			}

			switch (e.PropertyName)
			{
				case DataGenerationColumnPropertyName:
					if (DataGenerationColumn != null)
					{
						MaxValue = DataGenerationColumn.DateTimeMaxLimit;
						// The explicit value is set to the column minimum at the same time so an
						// explicit value always starts inside the new column's range.
						ExplicitValue = MinValue = DataGenerationColumn.DateTimeMinLimit;
					}

					break;
			}
		}
	}
}
