// The value converters ExecuteTaskEditor.xaml declares under GarbeNix.UI.Converters; no part declares them,
// so they are compiled here and the XAML's converters namespace points at this assembly.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace GarbeNix.UI.Converters
{
   /// <summary>
   /// Converts a boolean to its opposite, both ways.
   /// </summary>
   public class BooleanReverseConverter : IValueConverter
   {
      public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
      {
         return !(value is bool && (bool)value);
      }

      public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
      {
         return !(value is bool && (bool)value);
      }
   }

   /// <summary>
   /// True when the bound value differs from the converter parameter.
   /// </summary>
   public class ValueToDplNotEqualityConverter : IValueConverter
   {
      public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
      {
         return !Equals(value, parameter) && !Equals(value?.ToString(), parameter?.ToString());
      }

      public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
      {
         return Binding.DoNothing;
      }
   }

   /// <summary>
   /// Collapsed for true, visible for false.
   /// </summary>
   public class InverseBooleanToVisibilityConverter : IValueConverter
   {
      public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
      {
         return value is bool && (bool)value ? Visibility.Collapsed : Visibility.Visible;
      }

      public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
      {
         return !(value is Visibility && (Visibility)value == Visibility.Visible);
      }
   }
}
