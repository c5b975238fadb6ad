/*
 * Multi-binding converter that checks whether all bound values are bools equal to a test value. On
 * the way back it writes the incoming value into every source except those whose indexes the
 * parameter lists. Convert returns a bool or a Visibility, while ConvertBack uses
 * Binding.DoNothing to leave the skipped sources untouched.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Globalization;

namespace GarbeNix.UI.Sql.Converters
{
    public sealed class IsAllWithSubsetTwoWayConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            if (values == null || values.Length < 1)
            {
                // No values returns true for any target type, including a Visibility target.
                return true;
            }

            // if we're not all bools,
            if (!values.All(x => x is bool))
            {
                return DependencyProperty.UnsetValue;
            }

            bool testValue;

            if (parameter == null)
            {
                testValue = true;
            }
            else
            {
                // Only the text "false", in any case, tests for false; null or any other
                // parameter, even unparseable text, tests for true.
                if (string.Compare(parameter.ToString(), bool.FalseString, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    testValue = false;
                }
                else
                {
                    //default
                    testValue = true;
                }
            }

            if (targetType == typeof(bool) || targetType == typeof(bool?))
            {
                return values.Cast<bool>().All(x => x == testValue);
            }

            if (targetType == typeof(Visibility))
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

            // start with all being set to what we got, because that's the default unless we
            // explicitly cover the case below
            HashSet<int> outputsToSkip;
            // The skip list can arrive as an int array directly or as a comma-separated string
            // such as "0,2", which skips the first and third sources.
            var intTempArray = parameter as int[];
            if (intTempArray != null)
            {
                outputsToSkip = new HashSet<int>(intTempArray);
            }
            else
            {
                outputsToSkip = new HashSet<int>();
                var strTarget = parameter as string;
                if (!string.IsNullOrEmpty(strTarget))
                {
                    var arrStringsTempArray = strTarget.Split(new[] {','}, System.StringSplitOptions.RemoveEmptyEntries);
                    foreach (var arrString in arrStringsTempArray)
                    {
                        int outputIndex;
                        // Entries that are not integers are ignored. Indexes that are negative or
                        // not below targetTypes.Length never match a source, so they have no
                        // effect.
                        if (!string.IsNullOrEmpty(arrString) &&
                            int.TryParse(arrString, NumberStyles.Integer, NumberFormatInfo.InvariantInfo, out outputIndex))
                        {
                            outputsToSkip.Add(outputIndex);
                        }
                    }
                }
            }

            // we want to return a value, even if we can't succeed, or Binding will throw an exception
            object[] result = new object[targetTypes.Length];
            var valueType = (value == null ? typeof(object) : value.GetType());
            // simple example -- all targets, same as value
            for (int i = 0; i < targetTypes.Length; i++)
            {
                if (outputsToSkip.Contains(i))
                {
                    // Binding.DoNothing tells WPF to leave this source's current value as it is.
                    result[i] = Binding.DoNothing;
                }
                else
                {
                    // A target whose type differs from the value's runtime type gets its type
                    // default or null; e.g. value true with targets bool and string gives true and
                    // null.
                    result[i] = (targetTypes[i] == valueType
                                     ? value
                                     : targetTypes[i].IsValueType
                                           ? Activator.CreateInstance(targetTypes[i])
                                           : null);
                }
            }
            return result;
        }
    }
}
