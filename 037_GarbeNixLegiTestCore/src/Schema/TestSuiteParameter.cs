/*
 * Describes one named, typed suite parameter whose value is kept as text and must be convertible
 * to its Type. Setters notify through RaisePropertyChanged only on real changes. Revalidate checks
 * the parameter against the whole parameter list, recomputing IsValid and a possibly multi-line
 * ValidationErrorMessage. ToXElement and FromXElement turn it into and out of a Parameter element
 * carrying name, type and value attributes. Both Revalidate and FromXElement rely on ConvertValue,
 * which first tries Convert.ChangeType and then the type's TypeConverter.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Schema
{
    /// <summary>
    /// Data transfer class
    /// </summary>
    public class TestSuiteParameter : Contracts.Core.ITestSuiteParameter, IXElementSerializable
    {
        #region XML Properties

        /// <summary>
        /// Element name for the parameter
        /// </summary>
        internal const string ParameterElementName = "Parameter";

        /// <summary>
        /// Attribute name for the parameter name
        /// </summary>
        internal const string NameAttributeName = "name";

        /// <summary>
        /// Attribute name for the parameter type
        /// </summary>
        internal const string TypeAttributeName = "type";

        /// <summary>
        /// Attribute name for the parameter value
        /// </summary>
        internal const string ValueAttributeName = "value";

        #endregion // XML Properties

        #region Members

        /// <summary>
        /// The constants are the property names sent with change notifications and must match the
        /// property names exactly.
        /// </summary>
        private const string NamePropertyName = "Name";
        private string _name;
        private const string TypePropertyName = "Type";
        /// <summary>
        /// Held as a runtime Type; in XML it is written by FullName and read back with
        /// Type.GetType.
        /// </summary>
        private Type _type;
        private const string ValuePropertyName = "Value";
        private string _value;
        private const string IsValidPropertyName = "IsValid";
        private bool _isValid;
        private const string ValidationErrorMessagePropertyName = "ValidationErrorMessage";
        private string _validationErrorMessage;

        #endregion // Members

        #region Construction

        /// <summary>
        /// Initializes a new instance of the <see cref="TestSuiteParameter"/> class.
        /// </summary>
        public TestSuiteParameter()
        {
        }

        #endregion // Construction

        #region Properties

        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        public string Name
        {
            get { return _name; }
            set
            {
                if (_name == value)
                {
                    return;
                }
                _name = value;
                RaisePropertyChanged(NamePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the type.
        /// </summary>
        public Type Type
        {
            get { return _type; }
            set
            {
                // Compares Type objects by reference. The value text is not rechecked when the
                // type changes, so IsValid reflects only the last Revalidate call.
                if (_type == value)
                {
                    return;
                }
                _type = value;
                RaisePropertyChanged(TypePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        public string Value
        {
            get { return _value; }
            set
            {
                if (_value == value)
                {
                    return;
                }
                _value = value;
                RaisePropertyChanged(ValuePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is valid.
        /// </summary>
        public bool IsValid
        {
            get
            {
                return _isValid;
            }
            // Public setter, so callers can set the verdict directly; the next Revalidate
            // overwrites it.
            set
            {
                if (_isValid == value)
                {
                    return;
                }

                _isValid = value;
                RaisePropertyChanged(IsValidPropertyName);
            }
        }

        /// <summary>
        /// Revalidates the specified parameters.
        /// </summary>
        /// <param name="parameters">The parameters.</param>
        public void Revalidate(IList<Contracts.Core.ITestSuiteParameter> parameters)
        {
            // Excludes this instance by reference and compares names case-insensitively, so
            // "Count" and "count" in one list make both entries non-unique once each is
            // revalidated. A list holding only this parameter, or an empty list, yields false.
            var parameterNameIsNotUnique = parameters.Any(x => x != this && string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase));
            // Both checks run first so IsValid is set in one assignment and raises at most one
            // notification.
            var typeValueIsValid = CanConvertValue();

            IsValid = parameterNameIsNotUnique == false && typeValueIsValid == true;

            // Reset before rebuilding so that messages from an earlier run do not accumulate; this
            // raises a notification when an old message existed.
            ValidationErrorMessage = string.Empty;

            if (typeValueIsValid == false)
            {
                // Uses Type.Name, the short name; value "abc" with type System.Int32 reports
                // "Int32".
                ValidationErrorMessage = string.Format(
                    CultureInfo.CurrentCulture,
                    Strings.TestSuiteParameter_Revalidate_Cannot_interpret_the_value___0___as_type___1__,
                    Value,
                    Type.Name);
            }

            if (parameterNameIsNotUnique)
            {
                // A newline separates the two messages only when the conversion message came
                // first. For example, "abc" as Int32 with a duplicate name yields two lines, the
                // conversion problem first.
                if (string.IsNullOrEmpty(ValidationErrorMessage) == false)
                {
                    ValidationErrorMessage += Environment.NewLine;
                }

                ValidationErrorMessage += string.Format(
                    CultureInfo.CurrentCulture,
                    Strings.TestSuiteParameter_Revalidate_The_name___0___is_not_unique_in_the_set_of_parameters_,
                    Name);
            }
        }

        /// <summary>
        /// Gets or sets the validation error message.
        /// </summary>
        public string ValidationErrorMessage
        {
            get
            {
                return _validationErrorMessage;
            }
            set
            {
                if (_validationErrorMessage == value)
                {
                    return;
                }

                _validationErrorMessage = value;
                RaisePropertyChanged(ValidationErrorMessagePropertyName);
            }
        }
        
        #endregion // Properties

        #region Serializaiton

        /// <summary>
        /// Converts to XML.
        /// </summary>
        /// <returns>An XML element representing the parameter.</returns>
        public XElement ToXElement()
        {
            // The type is written by FullName without assembly qualification, for example
            // "System.Int32", which FromXElement resolves again with Type.GetType.
            return new XElement(
                ParameterElementName,
                Name.ToXAttribute(NameAttributeName),
                Type.FullName.ToXAttribute(TypeAttributeName),
                Value.ToXAttribute(ValueAttributeName));
        }

        /// <summary>
        /// The converted object is discarded; only whether the conversion succeeds matters.
        /// </summary>
        private bool CanConvertValue()
        {
            object output;
            return ConvertValue(Value, Type, out output);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Required because of framework design.")]
        internal static bool ConvertValue(string inputValue, Type type, out object value)
        {
            try
            {
                // Fast path through IConvertible with the invariant culture, so "1.5" parses as a
                // Double regardless of the user's locale. Only the three listed exception types
                // fall through to the fallback; any other exception from this call propagates to
                // the caller.
                value = Convert.ChangeType(inputValue, type, CultureInfo.InvariantCulture);

                return true;
            }
            catch (InvalidCastException)
            {
                // Not convertible
            }
            catch (FormatException)
            {
                // Not convertible
            }
            catch (OverflowException)
            {
                // Not convertible
            }
            
            try
            {
                // Fallback for types Convert.ChangeType cannot produce from a string, for example
                // Guid, whose TypeConverter parses the text. Any exception here means the value is
                // not convertible and the output is null. For example, "abc" as Int32 fails both
                // paths and returns false.
                var converter = TypeDescriptor.GetConverter(type);
                value = converter.ConvertFromString(inputValue);
                return true;
            }
            catch (Exception)
            {
                value = null;
                return false;
            }
        }

        /// <summary>
        /// Deserializes the specified element.
        /// </summary>
        /// <param name="element">The element.</param>
        public void FromXElement(XElement element)
        {
            // Properties are assigned as they are read, so an exception thrown partway leaves the
            // instance with the earlier values already changed.
            Name = element.GetChildAttributeValue(NameAttributeName);
            if (string.IsNullOrEmpty(Name))
            {
                throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "No name was found for the {0}", ParameterElementName));
            }

            var typeNameString = element.GetChildAttributeValue(TypeAttributeName);
            // When the type attribute is missing or empty, the existing Type is kept. A reused
            // instance therefore keeps its old type, while a fresh one fails the null check below.
            if(string.IsNullOrEmpty(typeNameString) == false)            
            {
                // Type.GetType with a plain full name resolves types from the core library and the
                // calling assembly. An unresolved name returns null and is reported by the check
                // below rather than thrown here.
                Type = Type.GetType(typeNameString);
            }

            if (Type == null)
            {
                throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "No type was found for the {0}", ParameterElementName));
            }

            Value = element.GetChildAttributeValue(ValueAttributeName);
            // The value is checked only after Type is settled, because conversion needs the target
            // type. Unlike Revalidate, a bad value here aborts loading with InvalidDataException.
            if (CanConvertValue() == false)
            {
                throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Value '{0}' could not be interpreted as type '{1}' for the element {2}", Value, Type.FullName, ParameterElementName));
            }
        }

        #endregion // Serializaiton

        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        public override string ToString()
        {
            // Returns the name alone, which is null for a parameter that has not been named.
            return Name;
        }

        /// <summary>
        /// Should be use to signal that a property has been changed
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Is an event raiser")]
        protected virtual void RaisePropertyChanged(string propertyName)
        {
            // Single funnel for every notification; an override sees each property change that
            // passes the setters' equality guards.
            PropertyChanged.Raise(this, propertyName);
        }
    }
}
