/*
 * Holds the settings of a char generator, exports them through MEF and builds on
 * RangeBaseSettings. The range starts as the full char range, ExplicitValue starts at its lowest
 * code, and ApplyConstraintsFrom narrows the range to a column's numeric limits. In explicit mode
 * GenerateTypeOutput returns ExplicitValue. Otherwise it draws codes in the range and retries
 * until IsAcceptableCharacter accepts one, after first scanning the range so the retry loop cannot
 * spin forever. IsIncludeNonPrintableCharacters decides whether control and format characters
 * count as acceptable, and characters go to and from XML as escaped name tokens.
 */
namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    using GarbeNix.Common.Helper;
    using System;
    using System.ComponentModel;
    using System.ComponentModel.Composition;
    using System.ComponentModel.DataAnnotations;
    using System.Globalization;
    using System.Xml;
    using System.Xml.Linq;
    using Contracts;
    using Helpers;
    using Properties;

    [Export( typeof( IDataGeneratorOutputSettings ) )]
    public class CharSettings : RangeBaseSettings<char>
    {
        public const string SettingsId = "0F3A13BA-AEBB-49D9-BA93-E4B49A2F7CDD";
        private readonly Guid _id = new Guid( SettingsId );
        private bool _isIncludeNonPrintableCharacters;
        private char _maxValue;
        private char _minValue;

        public CharSettings()
        {
            _maxValue = char.MaxValue;
            _minValue = char.MinValue;
            // ExplicitValue is set to the low end of the range, code 0, so explicit mode has a
            // defined value from the start.
            ExplicitValue = _minValue;
        }

        [Browsable( false )]
        public override bool CanGenerateExplicitValues
        {
            get
            {
                return true;
            }
        }

        [Browsable( false )]
        public override bool CanGenerateRandomValues
        {
            get
            {
                return true;
            }
        }

        [Browsable( false )]
        public override bool CanGenerateSequentialValues
        {
            get
            {
                return true;
            }
        }

        [Browsable( false )]
        public override Guid Id
        {
            get
            {
                return _id;
            }
        }

        /// <summary>
        /// When this is false, IsAcceptableCharacter rejects control characters such as tab and
        /// format characters such as the zero-width space.
        /// </summary>
        [Display( ResourceType = typeof( Strings ), Name = "IsIncludeNonPrintableCharacters" )]
        public bool IsIncludeNonPrintableCharacters
        {
            get
            {
                return _isIncludeNonPrintableCharacters;
            }

            set
            {
                if ( value.Equals( _isIncludeNonPrintableCharacters ) )
                {
                    return;
                }

                _isIncludeNonPrintableCharacters = value;
                RaisePropertyChanged( "IsIncludeNonPrintableCharacters" );
            }
        }

        /// <summary>
        /// Range limits the editable value to 0 to 65535, the full span of a char.
        /// </summary>
        [Range( 0, ushort.MaxValue )]
        [Display( ResourceType = typeof( Strings ), Name = "MaximumValue" )]
        public override char MaxValue
        {
            get
            {
                return _maxValue;
            }

            set
            {
                if ( value == _maxValue )
                {
                    return;
                }

                // The new bound is stored before ValidateValues runs, and the change event follows
                // validation.
                _maxValue = value;
                ValidateValues();
                RaisePropertyChanged();
            }
        }

        [Range( 0, ushort.MaxValue )]
        [Display( ResourceType = typeof( Strings ), Name = "MinimumValue" )]
        public override char MinValue
        {
            get
            {
                return _minValue;
            }

            set
            {
                if ( value == _minValue )
                {
                    return;
                }

                _minValue = value;
                ValidateValues();
                RaisePropertyChanged();
            }
        }

        /// <summary>
        /// Performs a deep clone.
        /// </summary>
        public override object Clone()
        {
            // The object initializer copies MaxValue before MinValue, so ValidateValues runs for
            // each bound in that order.
            return new CharSettings {ExplicitValue = ExplicitValue, IsUseExplicitValue = IsUseExplicitValue, MaxValue = MaxValue, MinValue = MinValue};
        }

        public override void FromXElement( XElement element )
        {
            if ( element == null )
            {
                throw new ArgumentNullException( "element" );
            }

            if ( element.Name.LocalName == null || element.Name.LocalName != "CharSettings" )
            {
                throw new ArgumentException(
                    string.Format( CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                        "CharSettings" ), "element" );
            }

            var parsedId = Guid.Empty;
            element.ParseChildAttribute( "Id", XAttributeParsers.Guid( x => parsedId = x ) );
            // Only an Id attribute equal to this type's fixed Id gets past this check.
            if ( parsedId != Id )
            {
                throw new ArgumentException(
                    string.Format( CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                        GetType().Name ), "element" );
            }

            element.ParseChildAttribute( "IsUseExplicitValue", XAttributeParsers.Boolean( x => IsUseExplicitValue = x ) );

            var explicitValue = element.Element( "ExplicitValue" );

            char explicitResult;
            // DecodeName turns _xHHHH_ escapes back into the character before char.TryParse, which
            // accepts exactly one character. Because ToXElement writes a space as _x0020_, the
            // whitespace check does not drop a stored space.
            if ( explicitValue != null && !string.IsNullOrWhiteSpace( explicitValue.Value ) &&
                 char.TryParse( XmlConvert.DecodeName( explicitValue.Value ), out explicitResult ) )
            {
                ExplicitValue = explicitResult;
            }

            // MaxValue is read before MinValue, and each bound goes through its setter, so
            // ValidateValues runs after each one.
            var maxValue = element.Element( "MaxValue" );

            var maxResult = MaxValue;
            if ( maxValue != null && !string.IsNullOrWhiteSpace( maxValue.Value ) && char.TryParse( XmlConvert.DecodeName( maxValue.Value ), out maxResult ) )
            {
                MaxValue = maxResult;
            }

            var minValue = element.Element( "MinValue" );

            var minResult = MinValue;
            if ( minValue != null && !string.IsNullOrWhiteSpace( minValue.Value ) && char.TryParse( XmlConvert.DecodeName( minValue.Value ), out minResult ) )
            {
                MinValue = minResult;
            }
        }

        public override void ApplyConstraintsFrom( IDataGenerationColumn column )
        {
            if ( column == null )
            {
                throw new ArgumentNullException( "column" );
            }

            // A column without limits leaves the range untouched.
            if ( !column.IsLimitedValues )
            {
                return;
            }

            // Each limit goes through ushort, so it becomes the char with that code; a limit of 65
            // becomes 'A'.
            var min = ( char ) ( ushort ) column.NumericMinLimit;
            var max = ( char ) ( ushort ) column.NumericMaxLimit;

            // Each bound only tightens. A column limited to 65..90 turns the full range into
            // 'A'..'Z', and a range already inside the limits stays as it is.
            if ( min > MinValue )
            {
                MinValue = min;
            }

            if ( max < MaxValue )
            {
                MaxValue = max;
            }
        }

        public override char GenerateTypeOutput()
        {
            if ( IsUseExplicitValue )
            {
                return ExplicitValue;
            }

            // A range of a single code returns that code directly, without the acceptability
            // check.
            if ( MinValue == MaxValue )
            {
                return MaxValue;
            }

            char result;
            var hasCandidate = false;
            // candidate is an int, so stepping past char.MaxValue (65535) ends the loop instead of
            // wrapping to 0. The scan stops at the first acceptable code. If MinValue is above
            // MaxValue, the body never runs and the method throws below.
            for ( var candidate = ( int ) MinValue; candidate <= MaxValue && !hasCandidate; candidate++ )
            {
                hasCandidate = IsAcceptableCharacter( ( char ) candidate );
            }

            // Throwing here keeps the retry loop from running forever. A range inside
            // 0xD800..0xDFFF holds only surrogates and ends here.
            if ( !hasCandidate )
            {
                throw new InvalidOperationException( "The range contains no character that can be generated." );
            }

            // Draws repeat until one is accepted, so a wide range with few acceptable codes can
            // take many tries.
            do
            {
                // Random.Next excludes its upper bound, so one is added to include MaxValue itself;
                // for MinValue 'a' and MaxValue 'd' the candidates are 'a' to 'd'.
                result = ( char ) Random.Next( MinValue, MaxValue + 1 );
            } while ( !IsAcceptableCharacter( result ) );

            return result;
        }

        private bool IsAcceptableCharacter( char value )
        {
            // Unassigned, private-use and surrogate codes are always rejected, and control and
            // format codes are rejected unless IsIncludeNonPrintableCharacters is set. With the
            // flag off, tab (Control) is rejected and 'A' is accepted.
            var category = char.GetUnicodeCategory( value );
            return category != UnicodeCategory.OtherNotAssigned && category != UnicodeCategory.PrivateUse &&
                   category != UnicodeCategory.Surrogate &&
                   ( IsIncludeNonPrintableCharacters || ( category != UnicodeCategory.Control && category != UnicodeCategory.Format ) );
        }

        public override XElement ToXElement()
        {
            // Characters are written as their literal text, which is what char.TryParse reads
            // back; XmlConvert.EncodeNmToken writes one not allowed in an XML name token as _xHHHH_, among
            // them code 0 and 65535, which XML text cannot hold, and DecodeName reads it back.
            return new XElement( "CharSettings", Id.ToXAttribute( "Id" ), IsUseExplicitValue.ToXAttribute( "IsUseExplicitValue" ),
                new XElement( "ExplicitValue" ) {Value = XmlConvert.EncodeNmToken( ExplicitValue.ToString( CultureInfo.InvariantCulture ) )},
                new XElement( "MaxValue" ) { Value = XmlConvert.EncodeNmToken( char.ToString( MaxValue ) ) },
                new XElement( "MinValue" ) { Value = XmlConvert.EncodeNmToken( char.ToString( MinValue ) ) } );
        }
    }
}
