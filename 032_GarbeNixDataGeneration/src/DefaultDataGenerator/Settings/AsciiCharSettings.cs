/*
 * Produces single ASCII characters as an explicit value, a fixed value when both bounds are equal,
 * or a random draw from MinValue up to, but not including, MaxValue. Control characters are
 * redrawn unless IsIncludeNonPrintableCharacters is set. Changing either bound revalidates both
 * bounds through AddError and RemoveError and then signals that every property changed. ToXElement
 * and FromXElement round-trip the settings, storing each character in a name-token encoding so
 * that characters XML text cannot hold survive.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.Composition;
using System.Globalization;
using System.Xml;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.CustomDataTypes;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
	[Export(typeof(IDataGeneratorOutputSettings))]
	public class AsciiCharSettings : NullableBaseSettings<AsciiChar>
	{
		#region Property characteristics

		public const String SettingsId = "EB8BEFE3-7881-479B-AD0B-B68BC1A7C00A";

		#endregion

		private readonly Guid _id = new Guid(SettingsId. Trim());

		private bool _isIncludeNonPrintableCharacters; // Includes 0-31 and 127
		private char _maxValue;
		private char _minValue;

		public AsciiCharSettings()
		{
			// With the default bounds of 65 and 122, a random draw yields 65 to 121, because the
			// upper bound is excluded; 122 itself comes only from an explicit value or from equal
			// bounds.
			_maxValue = (char)122;
			_minValue = (char)65;
			ExplicitValue = new AsciiChar { Value = _minValue };
		}

		[Browsable(false)]
		public override Boolean CanGenerateExplicitValues
		{
			get { return true; }
		}

		[Browsable(false)]
		public override Boolean CanGenerateRandomValues
		{
			get { return true; }
		}

		[Browsable(false)]
		public override Boolean CanGenerateSequentialValues
		{
			get { return true; }
		}

		#region Implementation of IDataGeneratorOutputSettings

		[Browsable(false)]
		public override Guid Id
		{
			get { return _id; }
		}

		#endregion

		#region Properties

		[Display(ResourceType = typeof(Strings), Name = "IsIncludeNonPrintableCharacters")]
		public bool IsIncludeNonPrintableCharacters
		{
			get { return _isIncludeNonPrintableCharacters; }
			set
			{
				if (Equals(value, _isIncludeNonPrintableCharacters))
				{
					return;
				}
				_isIncludeNonPrintableCharacters = value;
				RaisePropertyChanged("IsIncludeNonPrintableCharacters");
			}
		}

		[Range(0, 128)]
		[Display(ResourceType = typeof(Strings), Name = "MaximumValue")]
		public char MaxValue
		{
			get { return _maxValue; }
			// Both bounds are rechecked because one change can create or clear the error on the
			// other bound. Raising with a null name tells bindings that every property changed, so
			// both error displays refresh together.
			set
			{
				if (Equals(value, _maxValue))
				{
					return;
				}
				_maxValue = value;
				ValidateValues();
				RaisePropertyChanged(null);
			}
		}

		[Range(0, 128)]
		[Display(ResourceType = typeof(Strings), Name = "MinimumValue")]
		public char MinValue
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
				RaisePropertyChanged(null);
			}
		}

		[Display(ResourceType = typeof(Strings), Name = "ExplicitValue")]
		public char? ExplicitTypedValue
		{
			// Setting null stores an AsciiChar whose Value is null, not a null ExplicitValue, so
			// the getter then returns null through the first branch.
			get { return ExplicitValue == null ? null : ExplicitValue.Value; }
			set { ExplicitValue = new AsciiChar { Value = value }; }
		}

		#endregion

		public override Object Clone()
		{
			return new AsciiCharSettings
				{
					IsIncludeNonPrintableCharacters = IsIncludeNonPrintableCharacters,
					MaxValue = MaxValue,
					MinValue = MinValue,
					ExplicitValue = ExplicitValue,
					IsIncludeNullValues = IsIncludeNullValues,
					IsNullable = IsNullable,
					IsUseExplicitValue = IsUseExplicitValue
				};
		}

		/// <summary>
		/// MaxValue is applied before MinValue, and each setter revalidates both bounds. Loading 0
		/// to 10 over the defaults 65 to 122 first sets Max to 10, which flags both bounds because
		/// Max is below Min; setting Min to 0 then clears both errors.
		/// </summary>
		public override void FromXElement(XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException("element");
			}
			if ((element.Name.LocalName == null) || (element.Name.LocalName != "AsciiCharSettings"))
			{
				throw new ArgumentException(String.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, "AsciiCharSettings"), "element");
			}

			Guid parsedId = Guid.Empty;
			// A mismatched Id throws before any property has been changed.
			element.ParseChildAttribute("Id", XAttributeParsers.Guid(x => parsedId = x));
			if (parsedId != Id)
			{
				throw new ArgumentException(
					string.Format(
						CultureInfo.CurrentCulture,
						Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
						GetType().Name),
					"element");
			}

			element.ParseChildAttribute("IsIncludeNonPrintableCharacters",
										XAttributeParsers.Boolean(x => IsIncludeNonPrintableCharacters = x));
			element.ParseChildAttribute("IsIncludeNullValues", XAttributeParsers.Boolean(x => IsIncludeNullValues = x));
			element.ParseChildAttribute("IsNullable", XAttributeParsers.Boolean(x => IsNullable = x));
			element.ParseChildAttribute("IsUseExplicitValue", XAttributeParsers.Boolean(x => IsUseExplicitValue = x));

			var explicitValue = element.Element("ExplicitValue");
			if (explicitValue != null && !String.IsNullOrEmpty(explicitValue.Value))
			{
				// DecodeName turns the _xHHHH_ form written by ToXElement back into the character;
				// Char.Parse throws unless the decoded text is exactly one character.
				ExplicitValue = new AsciiChar { Value = Char.Parse(XmlConvert.DecodeName(explicitValue.Value)) };
			}
			else
			{
				ExplicitValue = new AsciiChar();
			}

			XElement elementMaxValue = element.Element("MaxValue");
			char maxValue = MaxValue;
			// A missing, empty or unparsable element leaves the current bound unchanged, because
			// TryParse must succeed before the setter runs.
			if ((elementMaxValue != null) && (!string.IsNullOrEmpty(elementMaxValue.Value)) && (char.TryParse(XmlConvert.DecodeName(elementMaxValue.Value), out maxValue)))
			{
				MaxValue = maxValue;
			}

			XElement elementMinValue = element.Element("MinValue");
			char minValue = MinValue;
			if ((elementMinValue != null) && (!string.IsNullOrEmpty(elementMinValue.Value)) && (char.TryParse(XmlConvert.DecodeName(elementMinValue.Value), out minValue)))
			{
				MinValue = minValue;
			}
		}

		public override void ApplyConstraintsFrom(IDataGenerationColumn column)
		{
		}

		/// <summary>
		/// An explicit value wins over everything else, and a null explicit value yields code 0.
		/// Equal bounds return that character directly, without the control-character check applied
		/// to random draws.
		/// </summary>
		public override AsciiChar GenerateTypeOutput()
		{
			if (IsUseExplicitValue)
			{
				return ExplicitValue ?? new AsciiChar { Value = (char) 0 };
			}

			if (MinValue == MaxValue)
			{
				return new AsciiChar { Value = MaxValue };
			}

			char value;
			Boolean resultsAreValid;
			// The guard runs only when Min is below Max. If Max is below Min, the call to
			// Random.Next further down throws ArgumentOutOfRangeException instead.
			if (!IsIncludeNonPrintableCharacters && MinValue < MaxValue && !HasPrintableCharacterInRange())
			{
				throw new InvalidOperationException("The range contains only non-printable characters, but non-printable characters are excluded.");
			}

			// Redraws until it gets a character that is allowed. If every code in [Min, Max) is a
			// control character and those are excluded, for example 0 to 31, no value can be drawn.
			do
			{
				// max is non inclusive
				value = (char)Random.Next(MinValue, MaxValue);
				var isControl = Char.IsControl(value);
				resultsAreValid = IsIncludeNonPrintableCharacters || !isControl;
			} while (!resultsAreValid);

			return new AsciiChar { Value = value };
		}

		public override XElement ToXElement()
		{
			// Each value is stored as the character itself, not its numeric code, which matches
			// the Char parsing in FromXElement. XmlConvert.EncodeNmToken writes a character not allowed
			// in an XML name token as _xHHHH_, among them code 0 and the space, which XML text cannot hold
			// or keep; DecodeName reads it back.
			return new XElement("AsciiCharSettings", new object[] { Id.ToXAttribute("Id"), IsIncludeNonPrintableCharacters.ToXAttribute("IsIncludeNonPrintableCharacters"), IsIncludeNullValues.ToXAttribute("IsIncludeNullValues"), IsNullable.ToXAttribute("IsNullable"), IsUseExplicitValue.ToXAttribute("IsUseExplicitValue"), new XElement("ExplicitValue") { Value = ((ExplicitValue != null) && (ExplicitValue.Value != null)) ? XmlConvert.EncodeNmToken(ExplicitValue.Value.ToString()) : string.Empty }, new XElement("MaxValue") { Value = XmlConvert.EncodeNmToken(MaxValue.ToString()) }, new XElement("MinValue") { Value = XmlConvert.EncodeNmToken(MinValue.ToString()) } });
		}

		/// <summary>
		/// Scans the same half-open range as the random draw. With Min 0 and Max 33 it reaches 32,
		/// the space, which is not a control character, and returns true; with Max 32 every code is
		/// a control character, so it returns false.
		/// </summary>
		private bool HasPrintableCharacterInRange()
		{
			for (int code = MinValue; code < MaxValue; code++)
			{
				if (!Char.IsControl((char)code))
				{
					return true;
				}
			}
			return false;
		}

		#region Validation

		/// <summary>
		/// The old error is removed first so a corrected value drops its message. The ordering
		/// check returns early, so each bound carries at most one message at a time.
		/// </summary>
		private void ValidateNewMaxValue()
		{
			RemoveError("MaxValue");

			if (MaxValue < MinValue)
			{
				AddError("MaxValue", Strings.MaxValueArgumentMessage);
				return;
			}

			if (MaxValue < '\0' || MaxValue > 128)
			{
				AddError("MaxValue", Strings.AsciiCharSettings_MaxValue_The_ASCII_character_code_must_not_be_less_than_zero_or_greater_than_128_);
			}
		}

		private void ValidateNewMinValue()
		{
			RemoveError("MinValue");

			if (MinValue < 0 || MinValue > MaxValue)
			{
				AddError("MinValue", Strings.MinValueArgumentMessage);
				return;
			}

			if (MinValue < '\0' || MinValue > 128)
			{
				AddError("MinValue", Strings.AsciiCharSettings_MaxValue_The_ASCII_character_code_must_not_be_less_than_zero_or_greater_than_128_);
			}
		}

		/// <summary>
		/// Each validator removes and re-adds only the error under its own property name.
		/// </summary>
		private void ValidateValues()
		{
			ValidateNewMinValue();
			ValidateNewMaxValue();
		}

		#endregion
	}
}
