/*
 * Multi-value converter that shows a test object when its IsEnabled matches a bool-like parameter
 * and, if a second value is bound, its TestObjectType appears in that list. The first value must
 * be an ITestObject; an empty array or a wrong first value collapses the element.
 */
namespace GarbeNix.LegiTest.Core.Converters
{
    using GarbeNix.LegiTest.Contracts.Core;
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Windows;
    using System.Windows.Data;

    public class TestObjectEnabledVisibilityConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            if (values == null || values.Length < 1)
            {
                return Visibility.Collapsed;
            }
            
            ITestObject testObject = values[0] as ITestObject;
            if (testObject == null)
            {
                return Visibility.Collapsed;
            }

            // Get the IsEnabled
            bool objectIsEnabled = testObject.IsEnabled;
            // A null, absent or unrecognised parameter counts as false, so by default the element
            // shows for disabled objects.
            bool targetValue = ObjectToBool(parameter);

            // If we dont have a list of effected types, just assume isenbaled equals the parameter
            if (values.Length < 2)
            {
                return objectIsEnabled == targetValue ? Visibility.Visible : Visibility.Collapsed; 
            }
            else
            {
                IList<TestObjectType> objectList = values[1] as IList<TestObjectType>;
                // A second value that is not an IList<TestObjectType> collapses; e.g. a disabled
                // object whose type is listed shows when the parameter is "false".
                return objectList == null ? Visibility.Collapsed : objectList.Any(x => x == testObject.TestObjectType) && objectIsEnabled == targetValue ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        private static bool ObjectToBool(object parameter)
        {
            bool? nullableBool = parameter as bool?;
            if (nullableBool.HasValue)
            {
                return nullableBool.Value;
            }

            string val = parameter as string;
            // Accepts a bool, or a string such as " true " or "TRUE" once trimmed and upper-cased;
            // anything else is false.
            return !string.IsNullOrWhiteSpace(val) && val.Trim().ToUpperInvariant() == "TRUE";
        }
    }
}
