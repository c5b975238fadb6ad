/*
 * A binding converter that returns ExcludedBrush for the Excluded and ExcludedByParent states. It
 * returns IncludedBrush for every other state and for values that are not a FilterState, including
 * null. Either brush may itself be null if it was never set.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;
using GarbeNix.CarbonFramework.UI.WrapperModels;

namespace GarbeNix.CarbonFramework.UI.Converters
{
    public class FilterStateToBrushConverter : IValueConverter
    {
        public Brush ExcludedBrush { get; set; }
        public Brush IncludedBrush { get; set; }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is FilterState)
            {
                var state = (FilterState)value;
                switch (state)
                {
                    case FilterState.ExcludedByParent:
                    case FilterState.Excluded:
                      return ExcludedBrush;
                }
            }

            // None, Included, any other state and non-FilterState input all end up here.
            return IncludedBrush;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Only one-way bindings can use this converter.
            throw new NotImplementedException();
        }
    }
}
