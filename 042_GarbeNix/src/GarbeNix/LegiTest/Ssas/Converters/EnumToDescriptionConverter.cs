/*
 * Turns an enum value into display text for bindings: the text of the member's Description
 * attribute if it has one, otherwise the member name. A null source gives
 * DependencyProperty.UnsetValue, so the binding uses its fallback value.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Reflection;
using System.Windows;
using System.Windows.Data;

namespace GarbeNix.LegiTest.Ssas.Converters
{
    public class EnumToDescriptionConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null)
            {
                return DependencyProperty.UnsetValue;
            }
            // The value must be a boxed enum; a value of any other type fails this cast.
            return GetDescription((Enum)value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Enum.ToObject(targetType, value);
        }

        internal static object GetDescription(Enum enumObj)
        {
            Type type = enumObj.GetType();

            // For a defined value, ToString gives the member name:
            // ClassicProcessMode.ProcessIndexes gives "ProcessIndexes", whose Description is
            // "Index". An undefined number gives digits, which match no member, so GetName then
            // returns null.
            MemberInfo[] memberInfo = type.GetMember(enumObj.ToString());
            if (memberInfo != null && memberInfo.Length > 0)
            {
                object[] attrs = memberInfo[0].GetCustomAttributes(typeof(DescriptionAttribute), false);
                if (attrs != null && attrs.Length > 0)
                {
                    return ((DescriptionAttribute)attrs[0]).Description;
                }
            }

            return Enum.GetName(type, enumObj);
        }
    }
}
