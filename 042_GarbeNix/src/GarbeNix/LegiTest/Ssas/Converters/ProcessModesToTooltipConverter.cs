/*
 * Supplies localized tooltip text for a ClassicProcessMode in bindings by switching over the mode
 * and returning the matching resource string from Strings. Null input gives
 * DependencyProperty.UnsetValue. Any mode without its own case, such as ProcessDefault or an
 * undefined number, gets the default tooltip. ConvertBack does not look the tooltip text up in
 * reverse; it passes the bound value and target type to Enum.ToObject.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using GarbeNix.LegiTest.Ssas.Enums;
using GarbeNix.LegiTest.Ssas.Properties;
using System.Windows;
using System.Windows.Data;

namespace GarbeNix.LegiTest.Ssas.Converters
{
    [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ModesTo", Justification = "It is Modes To, not Modesto")]
    public class ProcessModesToTooltipConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null)
            {
                return DependencyProperty.UnsetValue;
            }
            // The value must be a boxed ClassicProcessMode; a value of another type fails the
            // unboxing.
            return GetTooltip((ClassicProcessMode)value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Enum.ToObject(targetType, value);
        }

        private static object GetTooltip(ClassicProcessMode value)
        {
            // ProcessDefault has no case of its own and lands in the default branch, so that
            // string also serves as its tooltip.
            switch (value)
            {
                case ClassicProcessMode.ProcessFull:
                    {
                        return Strings.ProcessModesToTooltipConverter_Full;
                    }
                case ClassicProcessMode.ProcessData:
                    {
                        return Strings.ProcessModesToTooltipConverter_Data;
                    }
                case ClassicProcessMode.ProcessClear:
                    {
                        return Strings.ProcessModesToTooltipConverter_Clear;
                    }
                case ClassicProcessMode.ProcessIndexes:
                    {
                        return Strings.ProcessModesToTooltipConverter_Indexes;
                    }
                case ClassicProcessMode.ProcessDefrag:
                    {
                        return Strings.ProcessModesToTooltipConverter_Defrag;
                    }
                case ClassicProcessMode.ProcessUpdate:
                    {
                        return Strings.ProcessModesToTooltipConverter_Update;
                    }
                default:
                    {
                        return Strings.ProcessModesToTooltipConverter_Default;
                    }
            }
        }
    }
}
