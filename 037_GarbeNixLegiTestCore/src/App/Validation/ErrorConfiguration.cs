using System;
using System.Collections.ObjectModel;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;

namespace App.Validation
{
    /// <summary>
    /// Captures error specific configurations for test elements and provides
    /// serialization capabilities for these configurations.
    /// </summary>
    internal class ErrorConfiguration : ITestElementErrorConfiguration
    {
        #region Private Fields

        public const string ErrorConfigurationElementName = "ErrorConfiguration";
        public const string ExpectedExceptionElementName = "ExpectedExceptionType";
        public const string IncludeDerivedTypesAttributeName = "includeDerivedTypes";

        private readonly ObservableCollection<Type> _expectedExceptionTypes;
        #endregion

        #region Constructor

        /// <summary>
        /// Creates a new <see cref="ErrorConfiguration"/> instance.
        /// </summary>
        public ErrorConfiguration()
        {
            _expectedExceptionTypes = new ObservableCollection<Type>();
            IncludeDerivedTypes = false;
        }

        #endregion

        #region ITestElementErrorConfiguration Implementation

        /// <summary>
        /// Gets the list of <see cref="Type"/> instances that describe
        /// the expected exceptions for corresponding assert errors.
        /// </summary>
        public ObservableCollection<Type> ExpectedExceptionTypes
        {
            get
            {
                return _expectedExceptionTypes;
            }
        }
		
        /// <summary>
        /// Gets or sets if derived exception types may be returned instead of
        /// the configured expected exception types.
        /// </summary>
        public bool IncludeDerivedTypes { get; set; }

        ///<summary>
        /// Gets a default error configuration.
        ///</summary>
        public static ErrorConfiguration Default = new ErrorConfiguration();

        ///<summary>
        /// Writes this <see cref="ErrorConfiguration" /> object to an <see cref="XElement" />.
        ///</summary>
        ///<returns></returns>
        public XElement ToXElement()
        {
            var xElement = new XElement(
                ErrorConfigurationElementName,
                IncludeDerivedTypes.ToXAttribute(IncludeDerivedTypesAttributeName));

            ExpectedExceptionTypes.Each(x => xElement.Add(TypeHelper.TypeToXElement(ExpectedExceptionElementName, x)));

            return xElement;
        }

        ///<summary>
        /// Reads the properties of this <see cref="ErrorConfiguration" /> object
        /// from the specified <see cref="XElement" />.
        ///</summary>
        ///<param name="element"></param>
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // The configuration is read from a child element of the given element, not from the
            // element itself. When that child is absent, the current settings stay unchanged.
            var errorConfiguration = element.Element(ErrorConfigurationElementName);
            if (errorConfiguration == null)
            {
                return;
            }

            errorConfiguration
                .ParseChildAttribute(
                    IncludeDerivedTypesAttributeName, XAttributeParsers.Boolean(new Action<bool>(x => IncludeDerivedTypes = x)));

            // Types are appended to the existing list, so reading twice into the same object
            // duplicates entries. Elements whose type cannot be resolved are skipped silently.
            errorConfiguration
                .Elements(ExpectedExceptionElementName)
                .Each(x =>
                {
                    var type = x.TypeFromXElement();
                    if (type == null)
                    {
                        return;
                    }

                    ExpectedExceptionTypes.Add(type);
                });
        }

        #endregion
    }
}
