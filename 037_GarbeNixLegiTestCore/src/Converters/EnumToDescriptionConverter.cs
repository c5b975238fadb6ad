namespace GarbeNix.LegiTest.Core.Converters
{
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using System.Reflection;
    using System.Windows;
    using System.Windows.Data;

    /// <summary>
    /// One-way converter from an enum value to its Description attribute text, falling back to the
    /// member name.
    /// </summary>
    public class EnumToDescriptionConverter : IValueConverter
    {
        #region Implementation of IValueConverter

        /// <summary>Converts a value.</summary>
        /// <returns>A converted value. If the method returns null, the valid null value is used.</returns>
        /// <param name="value">The value produced by the binding source.</param>
        /// <param name="targetType">The type of the binding target property.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // UnsetValue makes the binding use its fallback value instead of showing a blank.
            if (value == null)
            {
                return DependencyProperty.UnsetValue;
            }

            // A non-null value that is not an enum throws InvalidCastException here.
            return GetEnumDescription((Enum)value);
        }

        /// <summary>Converts a value.</summary>
        /// <returns>A converted value. If the method returns null, the valid null value is used.</returns>
        /// <param name="value">The value that is produced by the binding target.</param>
        /// <param name="targetType">The type to convert to.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The value must be an integral number or enum of the target type; a description
            // string from Convert cannot be turned back.
            return Enum.ToObject(targetType, value);
        }
        #endregion

        internal static object GetEnumDescription(Enum enumCase)
        {
            Type type = enumCase.GetType();
            // For a flags combination or an undefined numeric value, ToString yields no single
            // member name, so no member is found.
            MemberInfo[] memberInfo = type.GetMember(enumCase.ToString());
            if (memberInfo != null && memberInfo.Length > 0)
            {
                object[] attributes = memberInfo[0].GetCustomAttributes(typeof(DescriptionAttribute), false);
                if (attributes != null && attributes.Length > 0)
                {
                    return ((DescriptionAttribute)attributes[0]).Description;
                }
            }

            // Returns null for values with no named member, such as combined flags.
            return Enum.GetName(type, enumCase);
        }
    }
}
