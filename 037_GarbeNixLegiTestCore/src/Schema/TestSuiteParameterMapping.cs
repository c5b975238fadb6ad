/*
 * Links a named suite parameter to one property of one test object, identified by its element Guid
 * and a property name. Setters notify through RaisePropertyChanged only on real changes.
 * Revalidate checks the mapping against the suite, its parameters and the other mappings, setting
 * IsValid and collecting a newline-separated ValidationErrorMessage. It must be re-run after any
 * of those inputs change. ToXElement and FromXElement convert the mapping to and from a Mapping
 * element whose three attributes are all required on load.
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
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Schema
{
    /// <summary>
    /// Data transfer class
    /// </summary>
    public class TestSuiteParameterMapping : Contracts.Core.ITestSuiteParameterMapping, IXElementSerializable
    {
        #region XML Properties

        /// <summary>
        /// Element name for the parameter mapping
        /// </summary>
        internal const string MappingElementName = "Mapping";

        /// <summary>
        /// Attribute name for the parameterName
        /// </summary>
        internal const string ParameterNameAttributeName = "parameterName";

        /// <summary>
        /// Attribute name for the targetElementId
        /// </summary>
        internal const string TargetElementIdAttributeName = "targetElementId";

        /// <summary>
        /// Attribute name for the targetPropertyName
        /// </summary>
        internal const string TargetPropertyNameAttributeName = "targetPropertyName";

        #endregion // XML Properties

        #region Members

        /// <summary>
        /// Property names sent with change notifications; each must match its property exactly.
        /// </summary>
        private const string ParameterNamePropertyName = "ParameterName";
        private string _parameterName;
        private const string TargetElementIdPropertyName = "TargetElementId";
        /// <summary>
        /// Guid.Empty until the property is set or loaded.
        /// </summary>
        private Guid _targetElementId;
        private const string TargetPropertyNamePropertyName = "TargetPropertyName";
        private string _targetPropertyName;
        private const string IsValidPropertyName = "IsValid";
        private bool _isValid;
        private const string ValidationErrorMessagePropertyName = "ValidationErrorMessage";
        private string _validationErrorMessage;

        #endregion // Members

        #region Construction

        /// <summary>
        /// Initializes a new instance of the <see cref="TestSuiteParameterMapping"/> class.
        /// </summary>
        public TestSuiteParameterMapping()
        {

        }

        #endregion // Construction

        #region Properties

        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Gets or sets the name of the parameter.
        /// </summary>
        public string ParameterName
        {
            get { return _parameterName; }
            set
            {
                if (_parameterName == value)
                {
                    return;
                }
                _parameterName = value;
                RaisePropertyChanged(ParameterNamePropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the target element identifier.
        /// </summary>
        public Guid TargetElementId
        {
            get { return _targetElementId; }
            set
            {
                // Guids compare by value, so assigning an equal Guid raises no notification.
                if (_targetElementId == value)
                {
                    return;
                }
                _targetElementId = value;
                RaisePropertyChanged(TargetElementIdPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the name of the target property.
        /// </summary>
        public string TargetPropertyName
        {
            get { return _targetPropertyName; }
            set
            {
                if (_targetPropertyName == value)
                {
                    return;
                }
                _targetPropertyName = value;
                RaisePropertyChanged(TargetPropertyNamePropertyName);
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
            // Public setter; the next Revalidate replaces whatever was set here.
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
        /// Revalidates the specified suite.
        /// </summary>
        /// <param name="suite">The suite.</param>
        /// <param name="parameters">The parameters.</param>
        /// <param name="parameterMappings">The parameter mappings.</param>
        public void Revalidate(
            Contracts.Core.ITestSuite suite,
            IList<Contracts.Core.ITestSuiteParameter> parameters, 
            IList<Contracts.Core.ITestSuiteParameterMapping> parameterMappings)
        {
            // Another mapping (compared by reference, so this one is excluded) conflicts when it
            // has the same element Guid and a case-insensitively equal property name, such as
            // "Timeout" and "timeout" on one element. Both mappings flag the conflict once each is
            // revalidated.
            var targetIsNotUnique = parameterMappings.Any(x => x != this && x.TargetElementId == TargetElementId && string.Equals(x.TargetPropertyName, TargetPropertyName, StringComparison.OrdinalIgnoreCase));
            // The parameter lookup also ignores case, so a mapping to "count" is satisfied by a
            // parameter named "Count". An empty parameter list always fails this check.
            var parameterInScope = parameters.Any(x => string.Equals(x.Name, ParameterName, StringComparison.OrdinalIgnoreCase));
            // This flag is true when the suite does find an object with TargetElementId, and the
            // valid state requires it to be true.
            var targetNotInScope = suite.FindTestObject(TargetElementId) != null;

            // All three checks feed one assignment, so IsValid raises at most one notification per
            // run.
            IsValid = targetIsNotUnique == false && parameterInScope == true && targetNotInScope == true;

            // Cleared first so each run rebuilds the message from scratch instead of appending to
            // the previous one.
            ValidationErrorMessage = string.Empty;

            if (parameterInScope == false)
            {
                // Messages appear in a fixed order: missing parameter, then duplicate target, then
                // missing target element.
                ValidationErrorMessage = string.Format(
                    CultureInfo.CurrentCulture,
                    Strings.TestSuiteParameterMapping_Revalidate_Could_not_find_the_parameter___0__,
                    ParameterName);
            }

            if (targetIsNotUnique)
            {
                // A newline is inserted only when an earlier message exists, so a single problem
                // produces a single line with no leading break.
                if (string.IsNullOrEmpty(ValidationErrorMessage) == false)
                {
                    ValidationErrorMessage += Environment.NewLine;
                }

                ValidationErrorMessage += Strings.TestSuiteParameterMapping_Revalidate_More_than_one_mapping_exists_for_this_target_property;
            }

            if (targetNotInScope == false)
            {
                // Same separator rule; with all three problems the message has three lines.
                if (string.IsNullOrEmpty(ValidationErrorMessage) == false)
                {
                    ValidationErrorMessage += Environment.NewLine;
                }

                ValidationErrorMessage += Strings.TestSuiteParameterMapping_Revalidate_Could_not_find_the_target_element_in_the_test_suite;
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
            // Writes the same three attributes that FromXElement requires, so an element produced
            // here from a fully set mapping reads back without error.
            return new XElement(
                MappingElementName,
                ParameterName.ToXAttribute(ParameterNameAttributeName),
                TargetElementId.ToXAttribute(TargetElementIdAttributeName),
                TargetPropertyName.ToXAttribute(TargetPropertyNameAttributeName));
        }

        /// <summary>
        /// Deserializes the specified element.
        /// </summary>
        /// <param name="element">The element.</param>
        public void FromXElement(XElement element)
        {
            // Attributes are checked in order and assigned as they are read, so a failure on a
            // later attribute leaves earlier properties already changed.
            ParameterName = element.GetChildAttributeValue(ParameterNameAttributeName);
            if (string.IsNullOrEmpty(ParameterName))
            {
                throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "No parameter name was found for the {0}", MappingElementName));
            }

            // The parser callback assigns TargetElementId; a false result aborts loading, so the
            // Guid attribute is mandatory.
            if (element.ParseChildAttribute(TargetElementIdAttributeName, XAttributeParsers.Guid(x => TargetElementId = x)) == false)
            {
                throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "No target element ID was found for the {0}", MappingElementName));
            }

            TargetPropertyName = element.GetChildAttributeValue(TargetPropertyNameAttributeName);
            // The property name is required too, though neither this method nor Revalidate checks
            // it against the target object's actual properties.
            if (string.IsNullOrEmpty(TargetPropertyName))
            {
                throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "No target property name was found for the {0}", MappingElementName));
            }
        }

        #endregion // Serializaiton

        /// <summary>
        /// Should be use to signal that a property has been changed
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Is an event raiser")]
        protected virtual void RaisePropertyChanged(string propertyName)
        {
            // Single point where notifications go out; subclasses can override it to observe each
            // accepted change.
            PropertyChanged.Raise(this, propertyName);
        }
    }
}
