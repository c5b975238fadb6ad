/*
 * Holds the settings of a generator that outputs bool values and exports them through MEF as an
 * IDataGeneratorOutputSettings. GenerateOutput and GenerateTypeOutput return ExplicitValue when
 * IsUseExplicitValue is set. Otherwise they draw from a Random, which ApplySeed can replace with a
 * seeded one. ToXElement and FromXElement write and read the settings as a BoolSettings element,
 * and the element's Id attribute must match this type's fixed Id. Each settable property raises
 * PropertyChanged through OnPropertyChanged, and only when its value actually changes.
 */
namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    using GarbeNix.Common.Helper;
    using System;
    using System.ComponentModel;
    using System.ComponentModel.Composition;
    using System.ComponentModel.DataAnnotations;
    using System.Globalization;
    using System.Runtime.CompilerServices;
    using System.Xml.Linq;
    using Contracts;
    using Helpers;
    using Properties;

    [Export(typeof (IDataGeneratorOutputSettings))]
    public class BoolSettings : IDataGeneratorOutputSettings<bool>
    {
        /// <summary>
        /// This is the fixed identity of this settings type. It is written as the Id attribute, and
        /// FromXElement rejects any element that carries another value.
        /// </summary>
        public const string SettingsId = "92A5DF00-7236-4552-8B09-9BA8A0269FC3";
        private readonly Guid _id = new Guid( SettingsId );
        private IDataGenerationColumn _dataGenerationColumn;
        private bool _isUseExplicitValue;

        /// <summary>
        /// This starts seeded from the clock, so output differs from run to run until ApplySeed
        /// swaps in a seeded instance. GenerateTypeOutput reads whichever instance is current.
        /// </summary>
        private Random _random = new Random();
        private bool _value;

        public event PropertyChangedEventHandler PropertyChanged;

        [Browsable( false )]
        public bool CanGenerateExplicitValues
        {
            get
            {
                return true;
            }
        }

        [Browsable( false )]
        public bool CanGenerateRandomValues
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Sequential generation is not offered for bool; only the explicit and random modes report
        /// true.
        /// </summary>
        [Browsable( false )]
        public bool CanGenerateSequentialValues
        {
            get
            {
                return false;
            }
        }

        [Browsable( false )]
        public IDataGenerationColumn DataGenerationColumn
        {
            get
            {
                return _dataGenerationColumn;
            }

            set
            {
                // An unchanged assignment returns early, so no PropertyChanged is raised for it.
                if ( Equals( value, _dataGenerationColumn ) )
                {
                    return;
                }

                _dataGenerationColumn = value;
                OnPropertyChanged();
            }
        }

        [Browsable( false )]
        public Type DataType
        {
            get
            {
                return typeof( bool );
            }
        }

        [Browsable( false )]
        public string Error
        {
            // Error and the column indexer both return null for every input, so no property ever
            // reports an error.
            get
            {
                return null;
            }
        }

        [Display( ResourceType = typeof( Strings ), Name = "ExplicitValue" )]
        public bool ExplicitValue
        {
            get
            {
                return _value;
            }

            set
            {
                if ( value.Equals( _value ) )
                {
                    return;
                }

                _value = value;
                OnPropertyChanged();
            }
        }

        [Browsable( false )]
        public Guid Id
        {
            get
            {
                return _id;
            }
        }

        [Browsable( false )]
        public bool IsErrorPresent
        {
            get
            {
                return false;
            }
        }

        [Browsable( false )]
        public bool IsNullable
        {
            // Generated values are plain bool and never null.
            get
            {
                return false;
            }
        }

        [Display( ResourceType = typeof( Strings ), Name = "IsUseExplicitValue" )]
        public bool IsUseExplicitValue
        {
            get
            {
                return _isUseExplicitValue;
            }

            set
            {
                if ( value.Equals( _isUseExplicitValue ) )
                {
                    return;
                }

                _isUseExplicitValue = value;
                OnPropertyChanged();
            }
        }

        public string this[string columnName]
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// Performs a deep clone.
        /// </summary>
        public object Clone()
        {
            // The copy gets only ExplicitValue and IsUseExplicitValue. It starts with its own
            // clock-seeded Random, so a seed applied to this instance does not carry over.
            return new BoolSettings {ExplicitValue = ExplicitValue, IsUseExplicitValue = IsUseExplicitValue};
        }

        public void FromXElement( XElement element )
        {
            if ( element == null )
            {
                throw new ArgumentNullException( "element" );
            }

            // The element name must be exactly BoolSettings; any other name throws before anything
            // is read.
            if ( element.Name.LocalName == null || element.Name.LocalName != "BoolSettings" )
            {
                throw new ArgumentException(
                    string.Format( CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                        "BoolSettings" ), "element" );
            }

            var parsedId = Guid.Empty;
            // Only an Id attribute equal to this type's fixed Id passes the check below.
            element.ParseChildAttribute( "Id", XAttributeParsers.Guid( x => parsedId = x ) );
            if ( parsedId != Id )
            {
                throw new ArgumentException(
                    string.Format( CultureInfo.CurrentCulture, Strings.The_ID_of_the_output_settings_didn_t_match_this_generator_s_ID_XXX,
                        GetType().Name ), "element" );
            }

            // IsUseExplicitValue is applied before ExplicitValue and goes through its setter, so
            // listeners see a PropertyChanged for each value that differs.
            element.ParseChildAttribute( "IsUseExplicitValue", XAttributeParsers.Boolean( x => IsUseExplicitValue = x ) );

            var explicitValue = element.Element( "ExplicitValue" );

            bool explicitResult;
            // A missing, blank or unparsable ExplicitValue element leaves the current value in
            // place instead of failing. bool.TryParse accepts True or False in any letter case,
            // which matches what ToXElement writes.
            if ( explicitValue != null && !string.IsNullOrWhiteSpace( explicitValue.Value ) &&
                 bool.TryParse( explicitValue.Value, out explicitResult ) )
            {
                ExplicitValue = explicitResult;
            }
        }

        public object GenerateOutput()
        {
            return GenerateTypeOutput();
        }

        /// <summary>
        /// Seeds the generator-output object.
        /// </summary>
        /// <param name="seed"> The seed. </param>
        public void ApplySeed( int seed )
        {
            // Later random draws come from a new Random built from seed, and System.Random gives
            // the same sequence for the same seed. Calling this again restarts that sequence.
            _random = new Random( seed );
        }

        /// <summary>
        /// bool has no range, so column limits have nothing to narrow here.
        /// </summary>
        public void ApplyConstraintsFrom( IDataGenerationColumn column )
        {
            // no-op
        }

        public bool GenerateTypeOutput()
        {
            // Explicit mode wins over random mode, and ExplicitValue is returned unchanged on
            // every call.
            if ( IsUseExplicitValue )
            {
                return ExplicitValue;
            }

            return _random.NextBoolean();
        }

        public XElement ToXElement()
        {
            // This writes a BoolSettings element with Id and IsUseExplicitValue attributes and an
            // ExplicitValue child holding True or False. FromXElement reads the same shape back.
            return new XElement( "BoolSettings", Id.ToXAttribute( "Id" ), IsUseExplicitValue.ToXAttribute( "IsUseExplicitValue" ),
                new XElement( "ExplicitValue" ) {Value = ExplicitValue.ToString( CultureInfo.InvariantCulture )} );
        }

        [NotifyPropertyChangedInvocator]
        protected virtual void OnPropertyChanged( [CallerMemberName] string propertyName = null )
        {
            PropertyChanged.Raise( this, propertyName );
        }
    }
}
