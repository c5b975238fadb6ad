/*
 * Holds the settings of a byte generator, exports them through MEF and builds on
 * RangeBaseSettings. The MinValue to MaxValue range starts at 0 to 255, and its setters run
 * ValidateValues and then RaisePropertyChanged. ApplyConstraintsFrom narrows the stored range to a
 * column's limits. Unless an explicit value is in use, GenerateTypeOutput also clamps to the
 * attached DataGenerationColumn's limits on each call, without changing the stored range.
 * ToXElement and FromXElement round-trip the settings as a ByteSettings element keyed by this
 * type's fixed Id.
 */
namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    using GarbeNix.Common.Helper;
    using System;
    using System.ComponentModel;
    using System.ComponentModel.Composition;
    using System.ComponentModel.DataAnnotations;
    using System.Globalization;
    using System.Xml.Linq;
    using Contracts;
    using Helpers;
    using Properties;

    [Export( typeof( IDataGeneratorOutputSettings ) )]
    public class ByteSettings : RangeBaseSettings<byte>
    {
        public const string SettingsId = "B1560D18-D461-4164-A3B7-702CC3584752";
        private readonly Guid _id = new Guid( SettingsId );
        private byte _maxValue;
        private byte _minValue;

        /// <summary>
        /// A fresh instance starts with the full byte range, so it draws from 0 to 255 until the
        /// range is narrowed.
        /// </summary>
        public ByteSettings()
        {
            _maxValue = byte.MaxValue;
            _minValue = byte.MinValue;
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

        [Display( ResourceType = typeof( Strings ), Name = "MaximumValue" )]
        public override byte MaxValue
        {
            get
            {
                return _maxValue;
            }

            set
            {
                if ( value.Equals( _maxValue ) )
                {
                    return;
                }

                // The new value is stored before ValidateValues runs, so validation sees the
                // updated range, and the change event follows validation.
                _maxValue = value;
                ValidateValues();
                RaisePropertyChanged();
            }
        }

        [Display( ResourceType = typeof( Strings ), Name = "MinimumValue" )]
        public override byte MinValue
        {
            get
            {
                return _minValue;
            }

            set
            {
                if ( Equals( value, _minValue ) )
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
            // The object initializer runs the setters in order, so ValidateValues runs for
            // MaxValue before MinValue is copied. Copying the range 10..20 passes through 0..20 on
            // the way.
            return new ByteSettings {ExplicitValue = ExplicitValue, IsUseExplicitValue = IsUseExplicitValue, MaxValue = MaxValue, MinValue = MinValue};
        }

        public override void FromXElement( XElement element )
        {
            if ( element == null )
            {
                throw new ArgumentNullException( "element" );
            }

            if ( element.Name.LocalName == null || element.Name.LocalName != "ByteSettings" )
            {
                throw new ArgumentException(
                    string.Format( CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                        "ByteSettings" ), "element" );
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

            byte explicitResult;
            // byte.TryParse reads with the current culture, while ToXElement writes with the
            // invariant one. An out-of-range number such as 300 fails to parse and leaves the
            // value unchanged.
            if ( explicitValue != null && !string.IsNullOrWhiteSpace( explicitValue.Value ) &&
                 byte.TryParse( explicitValue.Value, out explicitResult ) )
            {
                ExplicitValue = explicitResult;
            }

            // MaxValue is read before MinValue. With a stored range of 0..255 and an element
            // holding MinValue 10 and MaxValue 20, the range passes through 0..20 before it
            // reaches 10..20.
            var maxValue = element.Element( "MaxValue" );

            var maxResult = MaxValue;
            if ( maxValue != null && !string.IsNullOrWhiteSpace( maxValue.Value ) && byte.TryParse( maxValue.Value, out maxResult ) )
            {
                MaxValue = maxResult;
            }

            var minValue = element.Element( "MinValue" );

            var minResult = MinValue;
            if ( minValue != null && !string.IsNullOrWhiteSpace( minValue.Value ) && byte.TryParse( minValue.Value, out minResult ) )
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

            var min = ( byte ) column.NumericMinLimit;
            var max = ( byte ) column.NumericMaxLimit;

            // Each bound only ever tightens. A range of 0..255 with column limits of 10..200
            // becomes 10..200, while a range of 50..100 stays 50..100.
            if ( min > MinValue )
            {
                MinValue = min;
            }

            if ( max < MaxValue )
            {
                MaxValue = max;
            }
        }

        public override byte GenerateTypeOutput()
        {
            // Explicit mode skips the range entirely and returns ExplicitValue as stored.
            if ( IsUseExplicitValue )
            {
                return ExplicitValue;
            }

            byte max, min;

            // Without a limited column, the stored range is used as it is.
            if ( DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues )
            {
                max = MaxValue;
                min = MinValue;
            }
            else
            {
                // This clamps against the column only for this draw and leaves MaxValue and
                // MinValue unchanged. With MaxValue 255 and a column maximum of 100, max here is
                // 100.
                max = ( MaxValue > DataGenerationColumn.NumericMaxLimit ) ? ( byte ) DataGenerationColumn.NumericMaxLimit : MaxValue;
                min = ( MinValue < DataGenerationColumn.NumericMinLimit ) ? ( byte ) DataGenerationColumn.NumericMinLimit : MinValue;
            }

            return Random.NextByte( min, max );
        }

        public override XElement ToXElement()
        {
            // The numbers are written as invariant-culture decimal text, which is the form
            // FromXElement parses back.
            return new XElement( "ByteSettings", Id.ToXAttribute( "Id" ), IsUseExplicitValue.ToXAttribute( "IsUseExplicitValue" ),
                new XElement( "ExplicitValue" ) {Value = ExplicitValue.ToString( CultureInfo.InvariantCulture )},
                new XElement( "MaxValue" ) { Value = MaxValue.ToString( CultureInfo.InvariantCulture ) },
                new XElement( "MinValue" ) { Value = MinValue.ToString( CultureInfo.InvariantCulture ) } );
        }
    }
}
