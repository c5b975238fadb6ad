using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    /// <summary>
    /// Base class for typed output settings. It holds per-property validation errors for
    /// IDataErrorInfo, the explicit value and null options, the column, and a random source that
    /// can be reseeded.
    /// </summary>
    public abstract class NullableBaseSettings<T> : IDataGeneratorOutputSettings<T>, IDataGeneratorOutputSettings, IXElementSerializable, INotifyPropertyChanged, ICloneable, IDataErrorInfo
    {
        private readonly Dictionary<string, string> _errors;
        private IDataGenerationColumn _dataGenerationColumn;
        private T _explicitValue;
        private bool _isErrorPresent;
        private bool _isIncludeNullValues;
        private bool _isNullable;
        private bool _isUseExplicitValue;

        protected NullableBaseSettings()
        {
            _errors = new Dictionary<string, string>();
            // New settings start out nullable with nulls included, so GenerateOutput can return
            // null until the constraints from a column turn this off.
            _isIncludeNullValues = true;
            _isNullable = true;
        }

        /// <summary>
        ///     Gets a value indicating whether this instance can generate explicit
        ///     values.
        /// </summary>
        [Browsable(false)]
        public abstract bool CanGenerateExplicitValues { get; }

        /// <summary>
        ///     Gets a value indicating whether this instance can generate random values.
        /// </summary>
        [Browsable(false)]
        public abstract bool CanGenerateRandomValues { get; }

        /// <summary>
        ///     Gets a value indicating whether this instance can generate sequential values.
        /// </summary>
        [Browsable(false)]
        public abstract bool CanGenerateSequentialValues { get; }

        [Browsable(false)]
        public IDataGenerationColumn DataGenerationColumn
        {
            get { return _dataGenerationColumn; }
            set
            {
                // Columns are compared with object.Equals, so a column that counts as equal to the
                // current one raises no notification.
                if (Equals(value, _dataGenerationColumn))
                {
                    return;
                }
                _dataGenerationColumn = value;

                RaisePropertyChanged("DataGenerationColumn");
            }
        }

        [Browsable(false)]
        public Type DataType
        {
            get { return typeof (T); }
        }

        [Browsable(false)]
        public virtual string Error
        {
            // There is no error for the object as a whole. Errors are reported per property
            // through the indexer.
            get { return null; }
        }

        [Browsable(false)]
        public T ExplicitValue
        {
            get { return _explicitValue; }
            set
            {
                if (Equals(value, _explicitValue))
                {
                    return;
                }
                _explicitValue = value;

                RaisePropertyChanged("ExplicitValue");
            }
        }

        /// <summary>
        ///     Gets a value indicating whether this instance is error present.
        /// </summary>
        /// <value>
        ///     <c>true</c> if this instance is error present; otherwise, <c>false</c> .
        /// </value>
        [Browsable(false)]
        public virtual bool IsErrorPresent
        {
            get { return _isErrorPresent; }
            protected set
            {
                if (value == _isErrorPresent)
                {
                    return;
                }
                _isErrorPresent = value;

                RaisePropertyChanged("IsErrorPresent");
            }
        }

        /// <summary>
        ///     Gets a value indicating whether this instance is include null values.
        /// </summary>
        /// <value>
        ///     <c>true</c> if this instance is include null values; otherwise, <c>false</c> .
        /// </value>
        [Display
            (ResourceType = typeof (Strings), Name = "IsIncludeNullValues")]
        public virtual bool IsIncludeNullValues
        {
            get { return _isIncludeNullValues; }
            set
            {
                if (value.Equals(_isIncludeNullValues))
                {
                    return;
                }
                _isIncludeNullValues = value;

                RaisePropertyChanged("IsIncludeNullValues");
            }
        }

        [System.ComponentModel.Browsable(false)]
        public virtual bool IsNullable
        {
            get { return _isNullable; }
            set
            {
                if (value.Equals(_isNullable))
                {
                    return;
                }
                _isNullable = value;

                RaisePropertyChanged("IsNullable");
            }
        }

        /// <summary>
        ///     Gets a value indicating whether this instance is use explicit value.
        /// </summary>
        /// <value>
        ///     <c>true</c> if this instance is use explicit value; otherwise, <c>false</c> .
        /// </value>
        [Display
            (ResourceType = typeof (Strings), Name = "IsUseExplicitValue")]
        public bool IsUseExplicitValue
        {
            get { return _isUseExplicitValue; }
            set
            {
                if (value.Equals(_isUseExplicitValue))
                {
                    return;
                }
                _isUseExplicitValue = value;

                RaisePropertyChanged("IsUseExplicitValue");
            }
        }

        private Random _random = new Random();

        protected Random Random
        {
            get { return _random; }
        }

        /// <summary>
        ///     Gets the <see cref="System.String"/> with the specified column name.
        /// </summary>
        /// <value>
        ///     The <see cref="System.String"/> .
        /// </value>
        /// <param name="columnName">
        ///     Name of the column.
        /// </param>
        /// <returns>
        ///     error message for the property. The default is null.
        /// </returns>
        public virtual string this[string columnName]
        {
            get
            {
                string result;
                // A property with no recorded error yields null, which IDataErrorInfo treats as
                // valid.
                return !_errors.TryGetValue(columnName, out result) ? null : result;
            }
        }

        /// <summary>
        ///     Adds the error.
        /// </summary>
        /// <param name="propertyName">
        ///     Name of the property.
        /// </param>
        /// <param name="errorMessage">
        ///     The error message.
        /// </param>
        public void AddError(string propertyName, string errorMessage)
        {
            // Each property has at most one error. A new message replaces the old one.
            _errors[propertyName] = errorMessage;

            // IsErrorPresent is recalculated after every change, so it stays in step with the
            // dictionary.
            IsErrorPresent = _errors.Count > 0;
        }

        /// <summary>
        ///     Apply constraints from the given <see cref="IDataGenerationColumn" />.
        /// </summary>
        /// <param name="column">
        ///     The column.
        /// </param>
        public abstract void ApplyConstraintsFrom(IDataGenerationColumn column);

        public abstract object Clone();

        /// <summary>
        ///     Generates an output value; when null values are included, some of the
        ///     results are <c>null</c>.
        /// </summary>
        /// <returns>
        ///     The output value.
        /// </returns>
        public object GenerateOutput()
        {
            // Random.Next(0, 50) gives 0..49. Ten of those 50 values are multiples of 5, so about
            // 20% of the outputs are null when both flags are set.
            if (IsNullable && IsIncludeNullValues && Random.Next(0, 50)%5 == 0)
                return null;
            return GenerateTypeOutput();
        }

        /// <summary>
        ///     This will generate a typed output of the given <see cref="System.Type"/>.
        /// </summary>
        /// <returns>An output value from the settings.</returns>
        public abstract T GenerateTypeOutput();

        /// <summary>
        ///     Gets the unique id of the settings. This is meant to allow a way for references
        ///     to these settings (other than the CLR type) used for serialization.
        /// </summary>
        /// <value>
        ///     The unique id of the settings.
        /// </value>
        [Browsable(false)]
        public abstract Guid Id { get; }

        /// <summary>
        ///     Reseeds the random generator with the given <paramref name="seed"/>.
        /// </summary>
        /// <param name="seed">
        ///     The seed.
        /// </param>
        public void ApplySeed(int seed)
        {
            // Replacing the generator makes the next outputs repeatable for a given seed. Any
            // earlier state of the sequence is discarded.
            _random = new Random(seed);
        }

        public abstract void FromXElement(System.Xml.Linq.XElement element);

        /// <summary>
        ///     Removes the error.
        /// </summary>
        /// <param name="propertyName">
        ///     Name of the property.
        /// </param>
        public void RemoveError(string propertyName)
        {
            _errors.Remove(propertyName);

            IsErrorPresent = _errors.Count > 0;
        }

        /// <summary>
        ///     Serialize the instance to an <see cref="System.Xml.Linq.XElement" />.
        /// </summary>
        /// <returns>
        ///     An instance of <see cref="System.Xml.Linq.XElement" />.
        /// </returns>
        public abstract System.Xml.Linq.XElement ToXElement();

        public event PropertyChangedEventHandler PropertyChanged;

        [NotifyPropertyChangedInvocator]
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Is event raiser.")]
        protected virtual void RaisePropertyChanged(string propertyName)
        {
            // Raise is an extension from the helper library. A null name is passed through to it
            // to mean "all properties".
            PropertyChanged.Raise(this, propertyName);
        }
    }
}
