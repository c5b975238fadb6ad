/*
 * Configures and generates random strings, or a fixed explicit value, with a length range and
 * options for an ASCII-only alphabet and for non-printable characters. The nullable flags come
 * from NullableBaseSettings, and ApplyConstraintsFrom copies a column's maximum length and
 * nullability into these settings. The length setters run ValidateLengths, which records MinLength
 * and MaxLength errors in the base error table before all properties are notified.
 * GenerateTypeOutput picks a length capped at 5000 and fills it with randomly drawn code units,
 * redrawing those in excluded Unicode categories. ToXElement and FromXElement round-trip the
 * settings as a StringSettings element checked against SettingsId.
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
	using Common.Helper;
    using GarbeNix.DataGeneration.Properties;

    #endregion

	[Export(typeof (IDataGeneratorOutputSettings))]
	public sealed class StringSettings : NullableBaseSettings<string>
	{
		#region Constants

		public const string SettingsId = "16F04CE0-8B02-4BAF-BF41-66271133EE6E";

		#endregion

		#region Fields

		private bool _isAscii;
        private bool _isIncludeNonPrintableCharacters;
		private int _maxLength;
		private int _minLength;

		#endregion

		#region Constructor

		public StringSettings()
		{
			// The default range is 0..int.MaxValue, and generation caps the length at 5000.
			_maxLength = int.MaxValue;
			_minLength = 0;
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
            // A new Guid is built from the constant on each read; Guid equality compares values,
            // so the comparison in FromXElement still matches.
            get { return new Guid(SettingsId); }
        }

		[Display(ResourceType = typeof(Strings), Name = "IsAscii")]
        public bool IsAscii
		{
			get { return _isAscii; }
			set
			{
				if (value.Equals(_isAscii))
				{
					return;
				}
				_isAscii = value;
                RaisePropertyChanged("IsAscii");
			}
		}

        [Display(ResourceType = typeof(Strings), Name = "IsIncludeNonPrintableCharacters")]
		public bool IsIncludeNonPrintableCharacters
		{
			get { return _isIncludeNonPrintableCharacters; }
			set
			{
				if (value.Equals(_isIncludeNonPrintableCharacters))
				{
					return;
				}
				_isIncludeNonPrintableCharacters = value;
				RaisePropertyChanged("IsIncludeNonPrintableCharacters");
			}
		}

        [Display(ResourceType = typeof(Strings), Name = "MaximumLength")]
        public int MaxLength
        {
            get { return _maxLength; }
            set
            {
                if (value == _maxLength)
                {
                    return;
                }
                _maxLength = value;
                ValidateLengths();
                // Null notifies every property, since changing one length can alter the errors on
                // both.
                RaisePropertyChanged(null);
            }
        }

        [Display(ResourceType = typeof(Strings), Name = "MinimumLength")]
        public int MinLength
        {
            get { return _minLength; }
            set
            {
                if (value == _minLength)
                {
                    return;
                }
                _minLength = value;
                ValidateLengths();
                RaisePropertyChanged(null);
            }
        }

        /// <summary>
        /// Passes through to the base ExplicitValue, sharing its storage, equality guard and
        /// notification.
        /// </summary>
        [Display(ResourceType = typeof(Strings), Name = "ExplicitValue")]
        public string ExplicitTypedValue
        {
            get { return ExplicitValue; }
            set { ExplicitValue = value; }
        }

        #endregion

		public override object Clone()
		{
			// Nullable flags and both character options are copied.
			return new StringSettings
			{
				ExplicitValue = ExplicitValue, 
                IsIncludeNullValues = IsIncludeNullValues,
				IsNullable = IsNullable,
				IsAscii = IsAscii,
				IsIncludeNonPrintableCharacters = IsIncludeNonPrintableCharacters,
				IsUseExplicitValue = IsUseExplicitValue, 
                MaxLength = MaxLength, 
                MinLength = MinLength
			};
		}

		public override void FromXElement(XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException("element");
			}
			if (element.Name.LocalName == null || element.Name.LocalName != "StringSettings")
			{
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, "StringSettings"), "element");
			}
			// ReSharper disable once AssignNullToNotNullAttribute
			var parsedId = Guid.Empty;
			// ReSharper disable once AssignNullToNotNullAttribute
			element.ParseChildAttribute("Id", XAttributeParsers.Guid(x => parsedId = x));
			if (parsedId != Id)
			{
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX, GetType().Name), "element");
			}
            // ReSharper disable once AssignNullToNotNullAttribute
            element.ParseChildAttribute("IsIncludeNonPrintableCharacters", XAttributeParsers.Boolean(x => IsIncludeNonPrintableCharacters = x));
			// ReSharper disable once AssignNullToNotNullAttribute
			element.ParseChildAttribute("IsIncludeNullValues", XAttributeParsers.Boolean(x => IsIncludeNullValues = x));
			// ReSharper disable once AssignNullToNotNullAttribute
			element.ParseChildAttribute("IsNullable", XAttributeParsers.Boolean(x => IsNullable = x));
			// ReSharper disable once AssignNullToNotNullAttribute
			element.ParseChildAttribute("IsUseExplicitValue", XAttributeParsers.Boolean(x => IsUseExplicitValue = x));
			XElement explicitValue = element.Element("ExplicitValue");
			// The text is taken verbatim without parsing, and an empty element gives an empty
			// string, so a null value saved by ToXElement loads back as an empty string.
			if (explicitValue != null)
			{
				ExplicitValue = explicitValue.Value;
			}
			XElement maxLength = element.Element("MaxLength");
			int tempMaxLength = MaxLength;
			// A missing, empty or non-integer element keeps the current MaxLength; MaxLength is
			// set before MinLength, and each setter revalidates both.
			if (maxLength != null && !string.IsNullOrEmpty(maxLength.Value) && int.TryParse(maxLength.Value, out tempMaxLength))
			{
				MaxLength = tempMaxLength;
			}
			XElement minLength = element.Element("MinLength");
			int tempMinLength = MinLength;
			if (minLength != null && !string.IsNullOrEmpty(minLength.Value) && int.TryParse(minLength.Value, out tempMinLength))
			{
				MinLength = tempMinLength;
			}
		}

        public override void ApplyConstraintsFrom(IDataGenerationColumn column)
        {
            if (column == null)
            {
                throw new ArgumentNullException("column");
            }
            // A column length of zero or less is ignored, leaving MaxLength as it was.
            if (column.CharacterMaxLength > 0)
            {
                MaxLength = column.CharacterMaxLength;
            }
			// The chained assignment gives IsNullable and IsIncludeNullValues the same value taken
			// from the column.
			IsIncludeNullValues = IsNullable = column.IsNullable; 
        }

        public override string GenerateTypeOutput()
        {                        
            // The explicit value bypasses the length and character settings entirely and is
            // returned even when null.
            if (IsUseExplicitValue)
            {
                return ExplicitValue;
            }
            int length;
			// With equal bounds no draw is made; e.g. MinLength and MaxLength both 8000 give a
			// length of 5000.
			if (MinLength == MaxLength)
			{
				length = MaxLength > 5000 ? 5000 : MaxLength;//Support for till CLR 4.0
			}
			else
			{
				// Next's upper bound is exclusive, hence the +1; e.g. lengths 3..10 give
				// Random.Next(3, 11). The lower bound is clamped to the capped maximum.
				var cappedMaxLength = MaxLength > 5000 ? 5000 : MaxLength;
				// Example: MinLength 6000 with MaxLength 7000 caps to 5000 and calls Next(5000,
				// 5001), so the length is 5000.
				length = Random.Next(Math.Min(MinLength, cappedMaxLength), cappedMaxLength + 1);
			}
            var result = new char[length];
            var minNumericValue = IsAscii ? 0 : 0x00; //Min value
            // Random.Next excludes its upper bound, so ASCII draws 0x00..0x7F and otherwise
            // 0x0000..0xFFFE; the lower bound is 0 either way.
            var maxNumericValue = IsAscii ? 0x80 : 0xFFFF; //Max value
            for (var i = 0; i < length; i++)
            {
                char outputCharacter;
                UnicodeCategory unicodeCategory;
                do
                {
                    // Each draw is a single UTF-16 code unit, so characters outside the Basic
                    // Multilingual Plane are never produced as a deliberate surrogate pair.
                    outputCharacter = (char)Random.Next(minNumericValue, maxNumericValue);
                    unicodeCategory = char.GetUnicodeCategory(outputCharacter);
                }
                // When non-printables are excluded, a code unit is redrawn until its category is
                // none of the five below; for ASCII this keeps the 95 characters 0x20..0x7E, since
                // 0x00..0x1F and 0x7F are control characters. When they are included, unpaired
                // surrogate halves can appear.
                while (!IsIncludeNonPrintableCharacters &&
                       (unicodeCategory == UnicodeCategory.OtherNotAssigned || //Unused code point
                        unicodeCategory == UnicodeCategory.PrivateUse || //Application defined
                        unicodeCategory == UnicodeCategory.Surrogate || //For surrogate pairs
                        unicodeCategory == UnicodeCategory.Control || //Control chararcters
                        unicodeCategory == UnicodeCategory.Format)); //Formatting chars
                result[i] = outputCharacter;
            }
            return new string(result);
        }

		public override XElement ToXElement()
		{
			// Attribute and element names match those FromXElement reads, and a null ExplicitValue
			// is written as an empty element.
			return new XElement("StringSettings",
                                XAttributeProducers.ToXAttribute(Id, "Id"),
								XAttributeProducers.ToXAttribute(IsIncludeNonPrintableCharacters, "IsIncludeNonPrintableCharacters"),
			                    XAttributeProducers.ToXAttribute(IsIncludeNullValues, "IsIncludeNullValues"),
			                    XAttributeProducers.ToXAttribute(IsNullable, "IsNullable"),
			                    XAttributeProducers.ToXAttribute(IsUseExplicitValue, "IsUseExplicitValue"),
                                new XElement("ExplicitValue") { Value = ExplicitValue ?? string.Empty },
                                new XElement("MaxLength") { Value = MaxLength.ToString(CultureInfo.InvariantCulture) },
                                new XElement("MinLength") { Value = MinLength.ToString(CultureInfo.InvariantCulture) });
		}

        #region Private

        /// <summary>
        /// Records an error when MaxLength is below MinLength or, with a column attached, above the
        /// column's CharacterMaxLength, e.g. 300 against a column of 255.
        /// </summary>
        private void ValidateMaxLength()
        {
            RemoveError("MaxLength");
            if (MaxLength < MinLength || (DataGenerationColumn != null && MaxLength > DataGenerationColumn.CharacterMaxLength))
            {
                AddError("MaxLength", Strings.MaxLengthArgumentMessage);
            }
        }

        /// <summary>
        /// Flags a negative MinLength or one above MaxLength, e.g. MinLength 20 with MaxLength 10.
        /// </summary>
        private void ValidateMinLength()
        {
            RemoveError("MinLength");
            if (MinLength < 0 || MinLength > MaxLength)
            {
                AddError("MinLength", Strings.MinLengthArgumentMessage);
            }
        }

        /// <summary>
        /// Both checks run together, so resolving a conflict from either side clears both errors;
        /// e.g. with no column attached, lowering MinLength from 20 to 5 with MaxLength 10 removes
        /// the MinLength and MaxLength errors.
        /// </summary>
        private void ValidateLengths()
        {            
            ValidateMinLength();
            ValidateMaxLength();
        }

        #endregion
	}
}
