/*
 * Compares a bound value with the converter parameter using Equals and returns a bool or
 * Visible/Collapsed. Two nulls count as equal and return bool true, even for a Visibility target.
 * ConvertBack passes back the value or the parameter when either has the target type, and maps
 * Visibility to bool.
 */
using System;
using System.Windows;
using System.Windows.Data;

namespace GarbeNix.UI.Sql.Converters {
  public class IsEqualToConverter: IValueConverter {
    public object Convert( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture ) {
      if ( value == null && parameter == null ) return true;
      if ( targetType == typeof ( Visibility ) )
        return value != null && value.Equals( parameter ) ? Visibility.Visible : Visibility.Collapsed;
      return value != null && value.Equals( parameter );
    }

    public object ConvertBack( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture ) {
      if ( value == null ) return null;

      var valueType = value.GetType();

      if ( valueType == targetType ) return value;
      if ( parameter != null && parameter.GetType() == targetType ) return parameter;

      if ( ( valueType == typeof ( Visibility ) ) && ( targetType == typeof ( bool ) ) )
        return ( ( Visibility )value ) == Visibility.Visible;

      return null;
    }
  }
}
