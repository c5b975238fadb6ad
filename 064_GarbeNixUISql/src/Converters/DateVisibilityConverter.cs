/*
 * Maps a DateTime either to a Visibility or to display text. For a Visibility target it shows the
 * element only when the date is DateTime.MinValue or MaxValue. For other targets it formats real
 * dates with the parameter as a format string, defaulting to the short date pattern "d", and
 * returns null for the sentinel values and dates before 1900.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace GarbeNix.UI.Sql.Converters {
  public class DateVisibilityConverter: IValueConverter {
      static readonly DateTime MinimumAllowedDateTime = new DateTime( 1900, 1, 1 );

    public object Convert( object value, Type targetType, object parameter, CultureInfo culture ) {
      if ( !( value is DateTime ) ) return null;

      var dt = ( DateTime )value;

      if ( targetType == typeof ( Visibility ) )
        return ( dt == DateTime.MinValue || dt == DateTime.MaxValue ) ? Visibility.Visible : Visibility.Collapsed;

      if ( ( dt == DateTime.MinValue ) || ( dt == DateTime.MaxValue ) || ( dt < MinimumAllowedDateTime ) )
        return null;

      return parameter == null ? dt.ToString( "d", CultureInfo.CurrentCulture ) : dt.ToString( parameter.ToString(), CultureInfo.CurrentCulture );
    }

    public object ConvertBack( object value, Type targetType, object parameter, CultureInfo culture ) {
      throw new NotImplementedException();
    }
  }
}
