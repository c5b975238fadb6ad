/*
 * Multi-binding converter that reports whether every bound value is a bool equal to a test value,
 * either as a bool or as Visible/Collapsed. ConvertBack just copies the single incoming value into
 * each source whose type matches exactly, and fills the rest with defaults.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;

namespace GarbeNix.UI.Sql.Converters
{
    [ValueConversion(typeof (IEnumerable<object>), typeof (bool))]
    [ValueConversion(typeof (IEnumerable<object>), typeof (Visibility))]
    public class IsAllConverter : IMultiValueConverter
    {
        [SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "OK")]
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            if (values == null || values.Length < 1)
            {
                // With no values the check counts as passed: it returns true, or Visible for a
                // Visibility target.
                return targetType == typeof (Visibility) ? Visibility.Visible : (object) true;
            }

            // if we're not all bools,
            if (!values.All(x => x is bool))
            {
                return  DependencyProperty.UnsetValue;
            }

            bool tv;
            // A null parameter tests for true. Otherwise the parameter must parse as a bool and be
            // true, so "True" tests for true, while "false" and unparseable text such as "yes"
            // both test for false.
            var testValue = parameter == null || (bool.TryParse(parameter.ToString().ToLowerInvariant(), out tv) && tv);

            if (targetType == typeof (bool) || targetType == typeof (bool?))
            {
                return values.Cast<bool>().All(x => x == testValue);
            }

            if (targetType == typeof (Visibility))
            {
                return values.Cast<bool>().All(x => x == testValue)
                           ? Visibility.Visible
                           : Visibility.Collapsed;
            }

            return DependencyProperty.UnsetValue;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            if (targetTypes == null)
            {
                throw new ArgumentNullException("targetTypes");
            }

            // we want to return a value, even if we can't succeed, or Binding will throw an exception
            object[] result = new object[targetTypes.Length];
            var valueType = (value == null ? typeof (object) : value.GetType());

            // simple example -- all targets, same as value
            for (int i = 0; i < targetTypes.Length; i++)
            {
                // Value-type targets that do not match get their default, e.g. false for bool, and
                // reference types get null. A null value has type object, so only object targets
                // receive it.
                result[i] = (targetTypes[i] == valueType
                                 ? value
                                 : targetTypes[i].IsValueType ? Activator.CreateInstance(targetTypes[i]) : null);
            }
            return result;
        }
    }
}
