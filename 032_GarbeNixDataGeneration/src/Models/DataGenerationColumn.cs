/*
 * Holds the description of one table column for data generation: its storage type, limits,
 * nullability, identity and key flags, and the generator and generator output chosen to fill it.
 * Every setter drops unchanged values, stores the new one and raises PropertyChanged. The
 * constructor subscribes the column to its own event, so OnPropertyChanged recomputes the derived
 * flags after each change. FromXElement reads a Column element attribute by attribute, then looks
 * up the generator by name, so ParentTable (and optionally a solution) must be in place before
 * loading. ToXElement writes the matching element, and the attached output's change events are
 * passed on as the column's own.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.Models
{
    [DebuggerDisplay("Column = {Name} ({DataTypeDisplay} / {InternalDataType})")]
    public sealed class DataGenerationColumn : IDataGenerationColumn
    {
        /// <summary>
        /// Public names used in change notifications; the output's notification name differs from
        /// its XML attribute name, which is DataGeneratorOutputName.
        /// </summary>
        public const string DataGeneratorOutputPropertyName = "DataGeneratorOutput";
        public const string IsSupportedDataTypePropertyName = "IsSupportedDataType";

        /// <summary>
        /// These strings are both the XML attribute names and the names passed to
        /// RaisePropertyChanged, and the switch in OnPropertyChanged matches on them, so renaming
        /// one changes the file format and the notification together.
        /// </summary>
        private const string CharacterMaxLengthAttributeName = "CharacterMaxLength";
        private const string CharacterSetNameAttributeName = "CharacterSetName";
        private const string ColumnElementName = "Column";
        private const string DataTypeAttributeName = "DataType";
        private const string DataTypeDisplayAttributeName = "DataTypeDisplay";
        private const string DateTimeMaxLimitAttributeName = "DateTimeMaxLimit";
        private const string DateTimeMinLimitAttributeName = "DateTimeMinLimit";
        private const string DateTimePrecisionAttributeName = "DateTimePrecision";
        private const string DefaultValueAttributeName = "DefaultValue";
        private const string InternalDataTypeAttributeName = "InternalDataType";
        private const string IsIdentityAttributeName = "IsIdentity";
        private const string IsIncludedInDataGenerationAttributeName = "IsIncludedInDataGeneration";
        private const string IsNullableAttributeName = "IsNullable";
        private const string NameAttributeName = "Name";
        private const string NumericPrecisionAttributeName = "NumericPrecision";
        private const string NumericScaleAttributeName = "NumericScale";
        private const string OrdinalPositionAttributeName = "OrdinalPosition";

        private const string DataGeneratorOutputNameAttributeName = "DataGeneratorOutputName";
        private const string DataGeneratorAttributeName = "DataGenerator";

        private const string IsForeignKeyAttributeName = "IsForeignKey";
        private const string IsComputedAttributeName = "IsComputed";

        private bool _canIncludeInDataGeneration;
        private int _characterMaxLength;
        private string _characterSetName;
        private IDataGeneratorOutput _dataGeneratorOutput;
        private string _dataType;
        private string _dataTypeDisplay;
        private DateTime _dateTimeMaxLimit;
        private DateTime _dateTimeMinLimit;
        private short _dateTimePrecision;
        private string _defaultValue;
        private Type _internalDataType;
        private bool _isIdentity;
        private bool _isIncludedInDataGeneration;
        private bool _isNullable;
        private string _name;
        private byte _numericPrecision;
        private int _numericScale;
        private int _ordinalPosition;
        private IDataGenerationTable _parentTable;
        private IDataGenerator _dataGenerator;
        private bool _isForeignKey;
        private bool _isComputed;
        /// <summary>
        /// The numeric limits and IsLimitedValues are neither read by FromXElement nor written by
        /// ToXElement, so they are not kept across a save and load done by this class.
        /// </summary>
        private double _numericMaxLimit;
        private double _numericMinLimit;
        private bool _isLimitedValues;
        private bool _canExcludeFromDataGeneration;
        private bool _isSupportedDataType;

        /// <summary>
        /// The fields are written directly here, so no notification fires and
        /// CanExcludeFromDataGeneration starts false until the first property change recomputes it.
        /// The defaults include the column in generation, allow the full DateTime range and use
        /// string as the storage type.
        /// </summary>
        public DataGenerationColumn()
        {
            _canIncludeInDataGeneration = true;
            _dateTimeMaxLimit = DateTime.MaxValue;
            _dateTimeMinLimit = DateTime.MinValue;
            _internalDataType = typeof(string);
            _isSupportedDataType = true;
            _isIncludedInDataGeneration = true;
            // The self-subscription makes every setter run OnPropertyChanged synchronously before
            // it returns, even when no outside listener is attached.
            PropertyChanged += OnPropertyChanged;

        }

        /// <summary>
        /// A column built this way always has a parent, which FromXElement needs to resolve the
        /// generator named in the file.
        /// </summary>
        public DataGenerationColumn(IDataGenerationTable parentTable)
            : this()
        {
            if (parentTable == null)
                throw new ArgumentNullException("parentTable");
            ParentTable = parentTable;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public bool CanExcludeFromDataGeneration
        {
            get { return _canExcludeFromDataGeneration; }
            set
            {
                // The equality guard also ends the recursion. OnPropertyChanged sets this
                // property, which raises a notification, which calls OnPropertyChanged again; that
                // second call computes the same value and returns here. Example: IsNullable set to
                // true raises IsNullable, CanExclude becomes true, CanExclude is raised again, the
                // recompute yields true again and stops at this guard.
                if (value.Equals(_canExcludeFromDataGeneration)) return;
                _canExcludeFromDataGeneration = value;
                RaisePropertyChanged("CanExcludeFromDataGeneration");
            }
        }

        public bool CanIncludeInDataGeneration
        {
            get { return _canIncludeInDataGeneration; }
            set
            {
                if (value.Equals(_canIncludeInDataGeneration))
                    return;
                _canIncludeInDataGeneration = value;
                RaisePropertyChanged("CanIncludeInDataGeneration");
            }
        }

        public int CharacterMaxLength
        {
            get { return _characterMaxLength; }
            set
            {
                if (_characterMaxLength == value)
                    return;
                _characterMaxLength = value;
                RaisePropertyChanged(CharacterMaxLengthAttributeName);
            }
        }

        public string CharacterSetName
        {
            get { return _characterSetName; }
            set
            {
                if (_characterSetName == value)
                    return;
                _characterSetName = value;
                RaisePropertyChanged(CharacterSetNameAttributeName);
            }
        }

        public IDataGenerator DataGenerator
        {
            get { return _dataGenerator; }
            set
            {
                // Compared by reference. Assigning a new generator leaves DataGeneratorOutput as
                // it is, so the output may still belong to the previous generator until it is set
                // again.
                if (value == _dataGenerator)
                    return;
                _dataGenerator = value;
                RaisePropertyChanged(DataGeneratorAttributeName);
            }
        }

        public IDataGeneratorOutput DataGeneratorOutput
        {
            get { return _dataGeneratorOutput; }
            set
            {
                if (_dataGeneratorOutput == value)
                    return;
                // The handler is removed from the old output before the swap, so only the current
                // output's changes are forwarded. Without this step, a replaced output would keep
                // raising events through this column.
                if (_dataGeneratorOutput != null)
                    _dataGeneratorOutput.PropertyChanged -= OnDataGeneratorOutputPropertyChanged;
                _dataGeneratorOutput = value;
                if (_dataGeneratorOutput != null)
                    _dataGeneratorOutput.PropertyChanged += OnDataGeneratorOutputPropertyChanged;
                // Raised after the subscription switch, so a listener that reads
                // DataGeneratorOutput already sees the new, subscribed instance.
                RaisePropertyChanged(DataGeneratorOutputPropertyName);
            }
        }

        public string DataType
        {
            get { return _dataType; }
            set
            {
                if (_dataType == value)
                    return;
                _dataType = value;
                RaisePropertyChanged(DataTypeAttributeName);
            }
        }

        public string DataTypeDisplay
        {
            get { return _dataTypeDisplay; }
            set
            {
                if (_dataTypeDisplay == value)
                    return;
                _dataTypeDisplay = value;
                RaisePropertyChanged(DataTypeDisplayAttributeName);
            }
        }

        public DateTime DateTimeMaxLimit
        {
            get { return _dateTimeMaxLimit; }
            set
            {
                // DateTime.Equals compares ticks only, so a value that differs only in Kind is
                // treated as unchanged and raises no event.
                if (value.Equals(_dateTimeMaxLimit))
                    return;
                _dateTimeMaxLimit = value;
                RaisePropertyChanged(DateTimeMaxLimitAttributeName);
            }
        }

        public DateTime DateTimeMinLimit
        {
            get { return _dateTimeMinLimit; }
            set
            {
                if (value.Equals(_dateTimeMinLimit))
                    return;
                _dateTimeMinLimit = value;
                RaisePropertyChanged(DateTimeMinLimitAttributeName);
            }
        }

        public short DateTimePrecision
        {
            get { return _dateTimePrecision; }
            set
            {
                if (_dateTimePrecision == value)
                    return;
                _dateTimePrecision = value;
                RaisePropertyChanged(DateTimePrecisionAttributeName);
            }
        }

        public string DefaultValue
        {
            get { return _defaultValue; }
            set
            {
                if (_defaultValue == value)
                    return;
                _defaultValue = value;
                RaisePropertyChanged(DefaultValueAttributeName);
            }
        }

        /// <summary>
        /// Setting this to null makes OnPropertyChanged clear IsSupportedDataType, and any non-null
        /// type sets it back to true.
        /// </summary>
        public Type InternalDataType
        {
            get { return _internalDataType; }
            set
            {
                if (_internalDataType == value)
                    return;
                _internalDataType = value;
                RaisePropertyChanged(InternalDataTypeAttributeName);
            }
        }

        /// <summary>
        /// Setting this to true makes OnPropertyChanged clear both inclusion flags. Setting it back
        /// to false does not restore them.
        /// </summary>
        public bool IsComputed
        {
            get { return _isComputed; }
            set
            {
                if (value.Equals(_isComputed))
                    return;
                _isComputed = value;
                RaisePropertyChanged(IsComputedAttributeName);
            }
        }

        public bool IsForeignKey
        {
            get { return _isForeignKey; }
            set
            {
                if (value.Equals(_isForeignKey))
                    return;
                _isForeignKey = value;
                RaisePropertyChanged(IsForeignKeyAttributeName);
            }
        }

        public bool IsIdentity
        {
            get { return _isIdentity; }
            set
            {
                if (_isIdentity == value)
                    return;
                _isIdentity = value;
                RaisePropertyChanged(IsIdentityAttributeName);
            }
        }

        public bool IsIncludedInDataGeneration
        {
            get { return _isIncludedInDataGeneration; }
            set
            {
                if (_isIncludedInDataGeneration == value) return;
                _isIncludedInDataGeneration = value;
                RaisePropertyChanged(IsIncludedInDataGenerationAttributeName);
            }
        }

        public bool IsNullable
        {
            get { return _isNullable; }
            set
            {
                if (_isNullable == value)
                    return;
                _isNullable = value;
                RaisePropertyChanged(IsNullableAttributeName);
            }
        }

        public string Name
        {
            get { return _name; }
            set
            {
                if (_name == value)
                    return;
                _name = value;
                RaisePropertyChanged(NameAttributeName);
            }
        }

        public byte NumericPrecision
        {
            get { return _numericPrecision; }
            set
            {
                if (_numericPrecision == value)
                    return;
                _numericPrecision = value;
                RaisePropertyChanged(NumericPrecisionAttributeName);
            }
        }

        public int NumericScale
        {
            get { return _numericScale; }
            set
            {
                if (_numericScale == value)
                    return;
                _numericScale = value;
                RaisePropertyChanged(NumericScaleAttributeName);
            }
        }

        public int OrdinalPosition
        {
            get { return _ordinalPosition; }
            set
            {
                if (_ordinalPosition == value)
                    return;
                _ordinalPosition = value;
                RaisePropertyChanged(OrdinalPositionAttributeName);
            }
        }

        public IDataGenerationTable ParentTable
        {
            get { return _parentTable; }
            set
            {
                if (_parentTable == value)
                    return;
                _parentTable = value;
                RaisePropertyChanged("ParentTable");
            }
        }

        public double NumericMaxLimit
        {
            get { return _numericMaxLimit; }
            set
            {
                // double.Epsilon is the smallest positive double, so in practice only an exactly
                // equal value is skipped. A NaN never passes the test, so assigning NaN always
                // raises the event.
                if (Math.Abs(_numericMaxLimit - value) < double.Epsilon)
                    return;
                _numericMaxLimit = value;
                RaisePropertyChanged("NumericMaxLimit");
            }
        }

        public double NumericMinLimit
        {
            get { return _numericMinLimit; }
            set
            {
                if (Math.Abs(_numericMinLimit - value) < double.Epsilon)
                    return;
                _numericMinLimit = value;
                RaisePropertyChanged("NumericMinLimit");
            }
        }

        public bool IsLimitedValues
        {
            get { return _isLimitedValues; }
            set
            {
                if (_isLimitedValues == value)
                    return;
                _isLimitedValues = value;
                RaisePropertyChanged("IsLimitedValues");
            }
        }
        
        #region IsSupportedDataType

        /// <summary>
        ///  Gets or sets the IsSupportedDataType.
        /// </summary>
        /// <value>
        /// The IsSupportedDataType.
        /// </value>
        public bool IsSupportedDataType
        {
            get { return _isSupportedDataType; }
            set
            {
                if (value.Equals(_isSupportedDataType)) return;
                _isSupportedDataType = value;
                RaisePropertyChanged(IsSupportedDataTypePropertyName);
            }
        }
        #endregion

        /// <summary>
        /// Without a solution, generator names resolve only against ParentTable.DataGenerators.
        /// </summary>
        public void FromXElement(XElement element)
        {
            FromXElement(element, null);
        }

        public void FromXElement(XElement element, IDataGenerationSolution dataGenerationSolution)
        {
            if (element == null) throw new ArgumentNullException("element");
            // The element name is compared as a full XName with no namespace, so a Column element
            // in any XML namespace is rejected.
            if (string.IsNullOrEmpty(element.Name.LocalName) || element.Name != ColumnElementName)
                throw new InvalidDataException("element.Name was not the correct element name.");

            // Each attribute is applied only when present, so a missing one keeps the column's
            // current value. On a fresh column that is the constructor default. IsComputed and
            // IsForeignKey are the exceptions and are reset to false, and the generator and output
            // are always reassigned.
            if (element.Attribute(NameAttributeName) != null)
                Name = element.GetChildAttributeValue(NameAttributeName);

            // The parser gets a callback that goes through the property setter, so the value
            // raises the usual notification and derived-flag update.
            if (element.Attribute(OrdinalPositionAttributeName) != null)
                element.ParseChildAttribute(OrdinalPositionAttributeName, XAttributeParsers.Int32(x => OrdinalPosition = x));

            if (element.Attribute(DataTypeAttributeName) != null)
                DataType = element.GetChildAttributeValue(DataTypeAttributeName);

            if (element.Attribute(DataTypeDisplayAttributeName) != null)
                DataTypeDisplay = element.GetChildAttributeValue(DataTypeDisplayAttributeName);

            if (element.Attribute(DateTimeMaxLimitAttributeName) != null)
                element.ParseChildAttribute(DateTimeMaxLimitAttributeName, XAttributeParsers.DateTime(x => DateTimeMaxLimit = x));

            if (element.Attribute(DateTimeMinLimitAttributeName) != null)
                element.ParseChildAttribute(DateTimeMinLimitAttributeName, XAttributeParsers.DateTime(x => DateTimeMinLimit = x));

            if (element.Attribute(DefaultValueAttributeName) != null)
                DefaultValue = element.GetChildAttributeValue(DefaultValueAttributeName);

            if (element.Attribute(InternalDataTypeAttributeName) != null)
            {
                var storedTypeName = element.GetChildAttributeValue(InternalDataTypeAttributeName);
                // A blank stored name keeps the current type. ToXElement writes an empty string
                // for a null type, so that round trip gives the string default on a fresh column.
                // A name that cannot be resolved throws here, and the properties set above stay
                // applied.
                if (!string.IsNullOrWhiteSpace(storedTypeName))
                    InternalDataType = ParseAndLoadType(storedTypeName, true, true);
            }
                

            if (element.Attribute(IsComputedAttributeName) != null)
                element.ParseChildAttribute(IsComputedAttributeName, XAttributeParsers.Boolean(x => IsComputed = x));
            else
                IsComputed = false; // Default for old solution files

            if (element.Attribute(IsIdentityAttributeName) != null)
                element.ParseChildAttribute(IsIdentityAttributeName, XAttributeParsers.Boolean(x => IsIdentity = x));

            if (element.Attribute(IsIncludedInDataGenerationAttributeName) != null)
                element.ParseChildAttribute(IsIncludedInDataGenerationAttributeName, XAttributeParsers.Boolean(x => IsIncludedInDataGeneration = x));

            if (element.Attribute(IsNullableAttributeName) != null)
                element.ParseChildAttribute(IsNullableAttributeName, XAttributeParsers.Boolean(x => IsNullable = x));

            if (element.Attribute(CharacterMaxLengthAttributeName) != null)
                element.ParseChildAttribute("CharacterMaxLength", XAttributeParsers.Int32(x => CharacterMaxLength = x));

            if (element.Attribute(CharacterSetNameAttributeName) != null)
                CharacterSetName = element.GetChildAttributeValue(CharacterSetNameAttributeName);

            // The Int32 result is cast to byte. In the default unchecked context values above 255
            // wrap, so for example 300 becomes 44.
            if (element.Attribute(NumericPrecisionAttributeName) != null)
                element.ParseChildAttribute("NumericPrecision", XAttributeParsers.Int32(x => NumericPrecision = (byte) x));

            if (element.Attribute(NumericScaleAttributeName) != null)
                element.ParseChildAttribute("NumericScale", XAttributeParsers.Int32(x => NumericScale = x));

            // The short cast likewise wraps values outside the Int16 range in an unchecked
            // context.
            if (element.Attribute(DateTimePrecisionAttributeName) != null)
                element.ParseChildAttribute(DateTimePrecisionAttributeName, XAttributeParsers.Int32(x => DateTimePrecision = (short) x));

            if (element.Attribute(IsForeignKeyAttributeName) != null)
                element.ParseChildAttribute(IsForeignKeyAttributeName, XAttributeParsers.Boolean(x => IsForeignKey = x));
            else
                IsForeignKey = false;
            //DataGenerator specific methods
            var dataGeneratorName = element.GetChildAttributeValue(DataGeneratorAttributeName);
            // Resolution order: a non-blank name is matched case-insensitively, first against the
            // table's generators and then against the solution's DataSources. A blank name takes
            // the table generator whose Id equals Guid.Empty. Without a parent table the generator
            // is null. Example: the attribute "names" matches a generator named "Names".
            if (ParentTable != null)
            {
                if (!string.IsNullOrWhiteSpace(dataGeneratorName))
                {
                    if(ParentTable.DataGenerators != null)
                        DataGenerator = ParentTable.DataGenerators.FirstOrDefault(x => string.Compare(dataGeneratorName, x.Name, StringComparison.OrdinalIgnoreCase) == 0);
                    // This fallback also runs when the table has no generator list, because the
                    // lookup above is then skipped and DataGenerator may still be null or hold an
                    // earlier value.
                    if (DataGenerator == null && dataGenerationSolution != null)
                        DataGenerator = dataGenerationSolution.DataSources.FirstOrDefault(x => string.Compare(dataGeneratorName, x.Name, StringComparison.OrdinalIgnoreCase) == 0);
                    
                }
                else
                {
                    DataGenerator = ParentTable.DataGenerators != null ? ParentTable.DataGenerators.FirstOrDefault(x => x.Id == Guid.Empty) : null;
                }
            }
            else
                DataGenerator = null;

            // The output is looked up only among the chosen generator's Outputs, by
            // case-insensitive name. A blank name or a null Outputs list leaves no output, and the
            // setter then detaches from any earlier one.
            if (DataGenerator == null)
            {
                DataGeneratorOutput = null;
            }
            else
            {
                var dataGeneratorOutputName = element.GetChildAttributeValue(DataGeneratorOutputNameAttributeName);
                if (!string.IsNullOrWhiteSpace(dataGeneratorOutputName) && DataGenerator.Outputs != null)
                    DataGeneratorOutput = DataGenerator.Outputs.FirstOrDefault(x => string.Compare(dataGeneratorOutputName, x.Name, StringComparison.OrdinalIgnoreCase) == 0);
                else
                    DataGeneratorOutput = null;
            }
        }

        /// <summary>
        /// Type.GetType is given custom resolvers, so a stored assembly-qualified name is resolved
        /// against assemblies already loaded in the current AppDomain. Nothing is loaded from disk.
        /// </summary>
        private static Type ParseAndLoadType(string storedTypeName, bool isThrowOnError, bool isIgnoreCase)
        {
            return Type.GetType(storedTypeName, ParseAssemblyName, ParseTypeFromAssembly, isThrowOnError, isIgnoreCase);
        }

        /// <summary>
        /// Only the simple assembly name is compared, case-insensitively. Version, culture and
        /// public key token in the stored name are ignored, so a type saved under one assembly
        /// version still resolves under another. An assembly that is not loaded yields null, and
        /// the load then fails.
        /// </summary>
        private static Assembly ParseAssemblyName(AssemblyName assemblyName)
        {
            return assemblyName != null 
                   ? AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(assembly => string.Compare(assembly.GetName().Name, assemblyName.Name, StringComparison.OrdinalIgnoreCase) == 0) 
                   : null;
        }

        private static Type ParseTypeFromAssembly(Assembly assembly, string className, bool isIgnoreCase)
        {
            // This always throws on a missing type, whatever isThrowOnError was passed to
            // ParseAndLoadType, and the case-insensitivity flag is passed through unchanged.
            return assembly.GetType(className, true, isIgnoreCase);
        }

        /// <summary>
        /// The output mirrors FromXElement. Null strings are written as empty attributes, the
        /// storage type as its AssemblyQualifiedName, and the byte and short values widened to int
        /// to match the Int32 parsers on load. The generator and output are kept only by name, so a
        /// reload must find them again by name. The inclusion and exclusion flags,
        /// IsSupportedDataType and the numeric limits are not written.
        /// </summary>
        public XElement ToXElement()
        {
            return new XElement(ColumnElementName,
                                Name.ToXAttribute(NameAttributeName),
                                OrdinalPosition.ToXAttribute(OrdinalPositionAttributeName),
                                DataType == null ? new XAttribute(DataTypeAttributeName, string.Empty) : DataType.ToXAttribute(DataTypeAttributeName),
                                DataTypeDisplay == null ? new XAttribute(DataTypeDisplayAttributeName, string.Empty) : DataTypeDisplay.ToXAttribute(DataTypeDisplayAttributeName),
                                DateTimeMaxLimit.ToXAttribute(DateTimeMaxLimitAttributeName),
                                DateTimeMinLimit.ToXAttribute(DateTimeMinLimitAttributeName),
                                DefaultValue == null ? new XAttribute(DefaultValueAttributeName, string.Empty) : DefaultValue.ToXAttribute(DefaultValueAttributeName),
                                InternalDataType == null ? new XAttribute(InternalDataTypeAttributeName, string.Empty) : InternalDataType.AssemblyQualifiedName.ToXAttribute(InternalDataTypeAttributeName),
                                IsComputed.ToXAttribute(IsComputedAttributeName),
                                IsForeignKey.ToXAttribute(IsForeignKeyAttributeName),
                                IsIdentity.ToXAttribute(IsIdentityAttributeName),
                                IsIncludedInDataGeneration.ToXAttribute(IsIncludedInDataGenerationAttributeName),
                                IsNullable.ToXAttribute(IsNullableAttributeName),
                                CharacterMaxLength.ToXAttribute(CharacterMaxLengthAttributeName),
                                CharacterSetName.ToXAttribute(CharacterSetNameAttributeName),
                                ((int)NumericPrecision).ToXAttribute(NumericPrecisionAttributeName),
                                NumericScale.ToXAttribute(NumericScaleAttributeName),
                                ((int)DateTimePrecision).ToXAttribute(DateTimePrecisionAttributeName),
                                (DataGenerator == null || string.IsNullOrWhiteSpace(DataGenerator.Name))
                                ? string.Empty.ToXAttribute(DataGeneratorAttributeName)
                                : DataGenerator.Name.ToXAttribute(DataGeneratorAttributeName),
                                (DataGeneratorOutput == null || string.IsNullOrWhiteSpace(DataGeneratorOutput.Name))
                                ? string.Empty.ToXAttribute(DataGeneratorOutputNameAttributeName)
                                : DataGeneratorOutput.Name.ToXAttribute(DataGeneratorOutputNameAttributeName)
                                );
        }

        /// <summary>
        /// Going through the setter detaches the forwarding handler and raises the
        /// DataGeneratorOutput notification.
        /// </summary>
        public void UnAssignDataGeneratorOutputSettings()
        {
            DataGeneratorOutput = null;
        }

        private void OnDataGeneratorOutputPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e == null)
                return;
            // The output's property name is raised as if the column had changed, so it also
            // reaches OnPropertyChanged. A forwarded name matching IsComputed or InternalDataType
            // would start that case, and the exclusion flag is recomputed after every forwarded
            // change.
            RaisePropertyChanged(e.PropertyName);
        }

        /// <summary>
        /// Runs after every change, including its own writes, and the setter equality guards stop
        /// the nested notifications once values settle.
        /// </summary>
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            if (propertyChangedEventArgs == null || string.IsNullOrWhiteSpace(propertyChangedEventArgs.PropertyName))
                return;

            switch (propertyChangedEventArgs.PropertyName)
            {
                case IsComputedAttributeName:
                    // The chained assignment first sets IsIncludedInDataGeneration to false and
                    // then CanIncludeInDataGeneration, and each step raises its own nested
                    // notification.
                    if (IsComputed)
                        CanIncludeInDataGeneration = IsIncludedInDataGeneration = false;
                    break;
                case InternalDataTypeAttributeName:
                    IsSupportedDataType = InternalDataType != null;
                    break;
            }

            // Exclusion is allowed only for a column that is neither a foreign key nor computed
            // and that can be left unfilled: identity, nullable or with a default. Example: not a
            // key, not computed, not nullable, DefaultValue "0" gives true; making it a foreign
            // key gives false.
            CanExcludeFromDataGeneration = !IsForeignKey && !IsComputed && (IsIdentity || IsNullable || !string.IsNullOrWhiteSpace(DefaultValue));
        }

        [NotifyPropertyChangedInvocator]
        private void RaisePropertyChanged(string propertyName)
        {
            // All setters call this method, with the column as the sender, so the self-subscribed
            // handler and outside listeners are notified in the order they subscribed.
            PropertyChanged.Raise(this, propertyName);
        }
    }
}
