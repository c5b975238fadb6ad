/*
 * Holds the settings of a DateTime generator, exports them through MEF and builds on
 * RangeBaseSettings, with a range that starts as DateTime.MinValue to DateTime.MaxValue. The
 * constructor subscribes the instance to its own PropertyChanged, so attaching a
 * DataGenerationColumn resets MaxValue, MinValue and ExplicitValue to that column's DateTime
 * limits. After that, ApplyConstraintsFrom only narrows the range. Unless an explicit value is in
 * use, GenerateTypeOutput also clamps to the attached column's limits on each draw. The range
 * bounds are written to XML as UTC and read back assuming UTC.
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
    public class DateTimeSettings : RangeBaseSettings<DateTime>
    {
        public const string SettingsId = "FF9CBB81-ABAB-4255-9FE2-5505721EE170";
        private readonly Guid _id = new Guid( SettingsId );
        private DateTime _maxValue;
        private DateTime _minValue;

        public DateTimeSettings()
        {
            _minValue = DateTime.MinValue;
            _maxValue = DateTime.MaxValue;

            // Subscribing in the constructor means every instance, clones included, reacts to
            // changes of its own DataGenerationColumn through OnPropertyChanged.
            PropertyChanged += OnPropertyChanged;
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
        public override DateTime MaxValue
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

                // The new bound is stored before ValidateValues runs, and the change event follows
                // validation.
                _maxValue = value;
                ValidateValues();
                RaisePropertyChanged();
            }
        }

        [Display( ResourceType = typeof( Strings ), Name = "MinimumValue" )]
        public override DateTime MinValue
        {
            get
            {
                return _minValue;
            }

            set
            {
                if ( value.Equals( _minValue ) )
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
            // The initializer does not set DataGenerationColumn, so the reset in OnPropertyChanged
            // does not run while the copy is built.
            return new DateTimeSettings {ExplicitValue = ExplicitValue, IsUseExplicitValue = IsUseExplicitValue, MaxValue = MaxValue, MinValue = MinValue};
        }

        public override void FromXElement( XElement element )
        {
            if ( element == null )
            {
                throw new ArgumentNullException( "element" );
            }

            if ( element.Name.LocalName == null || element.Name.LocalName != "DateTimeSettings" )
            {
                throw new ArgumentException(
                    string.Format( CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                        "DateTimeSettings" ), "element" );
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

            DateTime explicitResult;
            // ExplicitValue is parsed with DateTimeStyles.None, so text without a zone gives a
            // value of unspecified kind. This matches ToXElement, which writes ExplicitValue
            // without converting it.
            if ( explicitValue != null && !string.IsNullOrWhiteSpace( explicitValue.Value ) &&
                 DateTime.TryParse( explicitValue.Value, CultureInfo.InvariantCulture, DateTimeStyles.None, out explicitResult ) )
            {
                ExplicitValue = explicitResult;
            }

            var maxValue = element.Element( "MaxValue" );

            var maxResult = MaxValue;
            // The bounds are parsed with AssumeUniversal to match the UTC text that ToXElement
            // writes. Text without a zone is taken as UTC, and the parsed result is converted to
            // local time.
            if ( maxValue != null && !string.IsNullOrWhiteSpace( maxValue.Value ) &&
                 DateTime.TryParse( maxValue.Value, CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal, out maxResult ) )
            {
                MaxValue = maxResult;
            }

            var minValue = element.Element( "MinValue" );

            var minResult = MinValue;
            if ( minValue != null && !string.IsNullOrWhiteSpace( minValue.Value ) &&
                 DateTime.TryParse( minValue.Value, CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal, out minResult ) )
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

            var min = column.DateTimeMinLimit;
            var max = column.DateTimeMaxLimit;

            // Each bound only tightens: a column minimum later than MinValue raises it, and an
            // earlier one leaves it as it is. The same holds for the maximum in the other
            // direction.
            if ( min > MinValue )
            {
                MinValue = min;
            }

            if ( max < MaxValue )
            {
                MaxValue = max;
            }
        }

        public override DateTime GenerateTypeOutput()
        {
            if ( IsUseExplicitValue )
            {
                return ExplicitValue;
            }

            DateTime max, min;

            // Without a limited column, the stored range is used as it is.
            if ( DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues )
            {
                max = MaxValue;
                min = MinValue;
            }
            else
            {
                // This clamps against the column only for this draw, and the stored MaxValue and
                // MinValue stay as they are.
                max = ( MaxValue > DataGenerationColumn.DateTimeMaxLimit ) ? DataGenerationColumn.DateTimeMaxLimit : MaxValue;
                min = ( MinValue < DataGenerationColumn.DateTimeMinLimit ) ? DataGenerationColumn.DateTimeMinLimit : MinValue;
            }

            return Random.NextDateTime( min, max );
        }

        public override XElement ToXElement()
        {
            // The bounds go through ToUniversalTime before writing, but ExplicitValue does not.
            // The invariant culture's general format writes date and time to whole seconds.
            return new XElement( "DateTimeSettings", Id.ToXAttribute( "Id" ), IsUseExplicitValue.ToXAttribute( "IsUseExplicitValue" ),
                new XElement( "ExplicitValue" ) {Value = ExplicitValue.ToString( CultureInfo.InvariantCulture )},
                new XElement( "MaxValue" ) {Value = MaxValue.ToUniversalTime().ToString( CultureInfo.InvariantCulture )},
                new XElement( "MinValue" ) {Value = MinValue.ToUniversalTime().ToString( CultureInfo.InvariantCulture )} );
        }

        private void OnPropertyChanged( object sender, PropertyChangedEventArgs e )
        {
            // Events without a property name are ignored.
            if ( e == null || string.IsNullOrWhiteSpace( e.PropertyName ) )
            {
                return;
            }

            // Unlike ApplyConstraintsFrom, this overwrites all three values with the column's
            // limits, whether or not the column has IsLimitedValues set. Setting the column to
            // null changes nothing here.
            if ( e.PropertyName == DataGenerationColumnPropertyName && DataGenerationColumn != null )
            {
                MaxValue = DataGenerationColumn.DateTimeMaxLimit;
                // MaxValue is set first, then MinValue, and ExplicitValue takes the same column
                // minimum, so explicit mode then returns the earliest allowed value. Each setter
                // raises its own PropertyChanged, which comes back through this handler.
                ExplicitValue = MinValue = DataGenerationColumn.DateTimeMinLimit;
            }
        }
    }
}
