/*
 * Configures and produces random 16-bit integers between a minimum and a maximum, narrowed by a
 * column's numeric limits when one applies. Each bound setter revalidates both bounds through the
 * base class and then notifies all properties. ToXElement and FromXElement round-trip the settings
 * as a ShortSettings element whose Id must equal SettingsId. Clone copies the explicit value, its
 * flag and both bounds onto a fresh instance.
 */
namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
	#region

	using System;
	using System.ComponentModel;
    using System.ComponentModel.Composition;
    using System.ComponentModel.DataAnnotations;
    using System.Globalization;
	using System.Xml.Linq;
	using Contracts;
	using DataGeneration.Helpers;
	using Common.Helper;
    using GarbeNix.DataGeneration.Properties;

    #endregion

	[Export(typeof (IDataGeneratorOutputSettings))]
	public class ShortSettings : RangeBaseSettings<short>
	{
		#region Constants

        public const string SettingsId = "62B0E558-AEEA-4871-9F5B-262B0BA88007";

		#endregion

		#region Fields

	    /// <summary>
	    /// Parsed once from SettingsId; FromXElement rejects any element whose Id differs.
	    /// </summary>
	    private readonly Guid _id = new Guid(SettingsId);
		private short _maxValue;
		private short _minValue;

		#endregion

		#region Constructor

		public ShortSettings()
		{
			// The default range is 0 to 32767, so negative values appear only after MinValue is
			// lowered.
			_maxValue = short.MaxValue;
			_minValue = 0;
		}

		#endregion

		#region Properties

		[Browsable(false)]
		public override bool CanGenerateExplicitValues
		{
			get { return true; }
		}
		
		[Browsable(false)]
		public override bool CanGenerateRandomValues
		{
			get { return true; }
		}

		[Browsable(false)]
		public override bool CanGenerateSequentialValues
		{
			get { return true; }
		}

        [Browsable(false)]
        public override Guid Id
        {
            get { return _id; }
        }

	    [Display(ResourceType = typeof(Strings), Name = "MaximumValue")]
		public override short MaxValue
		{
			get { return _maxValue; }
			set
			{
				if (value.Equals(_maxValue))
				{
					return;
				}
				_maxValue = value;
				// Validation runs before the notification, so listeners reading IsErrorPresent or
				// the indexer already see the result for the new bound.
				ValidateValues();
				RaisePropertyChanged(null); //Raises both range properties changed
			}
		}

        [Display(ResourceType = typeof(Strings), Name = "MinimumValue")]
		public override short MinValue
		{
			get { return _minValue; }
			set
			{
				if (Equals(value, _minValue))
				{
					return;
				}
				_minValue = value;
				ValidateValues();
				RaisePropertyChanged(null); //Raises both range properties changed
			}
		}

		#endregion

		public override object Clone()
		{
			// Bounds are assigned MaxValue first; from the defaults 0..32767, cloning -10..-5
			// flags errors while MaxValue is -5 and MinValue still 0, then setting MinValue to -10
			// revalidates both and clears them.
			return new ShortSettings
			{
				ExplicitValue = ExplicitValue,
				IsUseExplicitValue = IsUseExplicitValue,
				MaxValue = MaxValue,
				MinValue = MinValue
			};
		}

		public override void FromXElement(XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException("element");
			}
			// The element name is checked before the Id, and either mismatch throws
			// ArgumentException.
			if (element.Name.LocalName == null || element.Name.LocalName != "ShortSettings")
			{
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, "ShortSettings"), "element");
			}
			// ReSharper disable once AssignNullToNotNullAttribute
			var parsedId = Guid.Empty;
			// ReSharper disable once AssignNullToNotNullAttribute
			element.ParseChildAttribute("Id", XAttributeParsers.Guid(x => parsedId = x));
			// parsedId starts as Guid.Empty, so unless the parser reports an Id equal to
			// SettingsId this throws.
			if (parsedId != Id)
			{
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, GetType().Name), "element");
			}
			// ReSharper disable once AssignNullToNotNullAttribute
			element.ParseChildAttribute("IsUseExplicitValue", XAttributeParsers.Boolean(x => IsUseExplicitValue = x));
			XElement explicitValue = element.Element("ExplicitValue");
			short tempExplicitValue;
			// A missing, blank or unparsable element, including text outside -32768..32767 such as
			// 40000, leaves the current value unchanged.
			if (explicitValue != null && !string.IsNullOrWhiteSpace(explicitValue.Value) && short.TryParse(explicitValue.Value, out tempExplicitValue))
			{
				ExplicitValue = tempExplicitValue;
			}
			// MaxValue is read before MinValue and each assignment revalidates both, so the final
			// error state reflects the pair as loaded.
			XElement maxValue = element.Element("MaxValue");
			short tempMaxValue = MaxValue;
			if (maxValue != null && !string.IsNullOrWhiteSpace(maxValue.Value) && short.TryParse(maxValue.Value, out tempMaxValue))
			{
				MaxValue = tempMaxValue;
			}
			XElement minValue = element.Element("MinValue");
			short tempMinValue = MinValue;
			if (minValue != null && !string.IsNullOrWhiteSpace(minValue.Value) && short.TryParse(minValue.Value, out tempMinValue))
			{
				MinValue = tempMinValue;
			}
		}

        public override void ApplyConstraintsFrom(IDataGenerationColumn column)
        {
            if (column == null)
            {
                throw new ArgumentNullException("column");
            }
            // Only narrows the range: a limit replaces a bound only when it is tighter, e.g.
            // limits -100..100 on 0..32767 keep MinValue 0 and set MaxValue to 100.
            if (!column.IsLimitedValues)
            {
                return;
            }
            var min = (short) column.NumericMinLimit;
            var max = (short) column.NumericMaxLimit;
            if (min > MinValue)
            {
                MinValue = min;
            }
            if (max < MaxValue)
            {
                MaxValue = max;
            }
        }

		public override short GenerateTypeOutput()
		{
			short max, min;
			if (DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues)
			{
				max = MaxValue;
				min = MinValue;
			}
			else
			{
				// Clamping is done per call and leaves the stored bounds unchanged.
				max = MaxValue > DataGenerationColumn.NumericMaxLimit ? (short) DataGenerationColumn.NumericMaxLimit : MaxValue;
				min = MinValue < DataGenerationColumn.NumericMinLimit ? (short) DataGenerationColumn.NumericMinLimit : MinValue;
			}
			// Example: MinValue 50 and MaxValue 32767 with column limits 10..20 give max 20 and
			// min 50, so min is pulled down and both ends become 20.
			if (min > max)
				min = max;

			return Random.NextShort(min, max);
		}

		public override XElement ToXElement()
		{
			// Root and child names match what FromXElement reads, and numbers use the invariant
			// culture so the text parses back to the same short.
			return new XElement("ShortSettings",
			                    XAttributeProducers.ToXAttribute(Id, "Id"),
			                    XAttributeProducers.ToXAttribute(IsUseExplicitValue, "IsUseExplicitValue"),
			                    new XElement("ExplicitValue") { Value = ExplicitValue.ToString(CultureInfo.InvariantCulture) },
			                    new XElement("MaxValue") { Value = MaxValue.ToString(CultureInfo.InvariantCulture) },
			                    new XElement("MinValue") { Value = MinValue.ToString(CultureInfo.InvariantCulture) });
		}
	}
}
