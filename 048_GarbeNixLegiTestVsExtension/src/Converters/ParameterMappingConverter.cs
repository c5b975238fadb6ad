using System;
using System.Globalization;
using System.Windows.Data;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Schema;

namespace GarbeNix.LegiTest.VsExtension.Converters
{
    /// <summary>
    /// Converts a test suite parameter mapping into a readable descriptive path.
    /// </summary>
    public class ParameterMappingConverter : IValueConverter
    {
        #region public properties

        /// <summary>
        /// The test suite to get parameter mappings for.
        /// </summary>
        public ITestSuite TestSuite { get; set; }

        #endregion public properties

        #region IValueConverter

        /// <summary>
        /// Returns an empty string, never null, for null input, a missing TestSuite, a value that
        /// is not a TestSuiteParameterMapping, or a target that is neither element nor asset.
        /// </summary>
        public object Convert(object value, Type targetType, 
            object parameter, CultureInfo culture)
        {
            // check input
            if (value == null || TestSuite == null) return string.Empty;

            var mapping = value as TestSuiteParameterMapping;
            if (mapping == null) return string.Empty;

            // find element
            var testObject = TestSuite.FindTestObject(mapping.TargetElementId);

            // try element first
            var testElement = testObject as ITestElement;
            // An object that is both element and asset takes the element's path. Example: path
            // "A.B" and property "Value" give "A.B.Value".
            if (testElement != null)
            {
                return testElement.GetDescriptivePath() + "." + mapping.TargetPropertyName;
            }

            // then try asset
            var testAsset = testObject as ITestAsset;
            if (testAsset != null)
            {
                return testAsset.GetDescriptivePath() + "." + mapping.TargetPropertyName;
            }

            return string.Empty;
        } // Convert()

        /// <summary>
        /// One-way only: always returns null.
        /// </summary>
        public object ConvertBack(object value, Type targetType,
            object parameter, CultureInfo culture)
        {
            return null;
        } // ConvertBack()

        #endregion
    } // ParameterMappingConverter
} // GarbeNix.LegiTest.VsExtension.Converters
