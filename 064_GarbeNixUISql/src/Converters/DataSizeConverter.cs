/*
 * Turns a numeric byte count into short readable text for a WPF binding, such as "1.5 KB". An
 * optional parameter of KB, MB, GB or TB says the bound number is already in that unit, so it is
 * first scaled up to bytes. The result is then divided by the largest power of 1024 it reaches and
 * formatted in the current culture.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace GarbeNix.UI.Sql.Converters
{
    public class DataSizeConverter : IValueConverter
    {
        /// <summary>
        /// Convert size in Bytes to something more readable than nn,nnn,nnn bytes
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null)
            {
                return null;
            }
            // Only these six numeric types are formatted; any other type, including byte or the
            // unsigned integers, falls through and returns null.
            if (value is short || value is int || value is long ||
                value is decimal || value is float || value is double)
            {
                double size = System.Convert.ToDouble(value, CultureInfo.InvariantCulture);
                if (parameter != null)
                {
                    var unitIndicator = parameter.ToString().ToUpperInvariant();
                    // A parameter that is none of the four unit names leaves size in bytes; e.g.
                    // value 2 with "MB" becomes 2 × 1048576 = 2097152 bytes, later shown as "2.0
                    // MB".
                    if (unitIndicator == "KB") size = size * 1024;
                    if (unitIndicator == "MB") size = size * Math.Pow(1024, 2);
                    if (unitIndicator == "GB") size = size * Math.Pow(1024, 3);
                    if (unitIndicator == "TB") size = size * Math.Pow(1024, 4);
                }
                // Negative values also land here. Example: 1536 fails this test and reaches the KB
                // branch, giving 1536 / 1024 = 1.5, shown as "1.5 KB" in an English culture.
                if (size < 1024)
                {
                    return size.ToString("N0", CultureInfo.CurrentCulture) + " B";
                }
                else if (size >= 1024 && size < Math.Pow(1024, 2))
                {
                    return ((size)/1024).ToString("N1", CultureInfo.CurrentCulture) + " KB";
                }
                else if (size >= Math.Pow(1024, 2) && size < Math.Pow(1024, 3))
                {
                    return ((size)/Math.Pow(1024, 2)).ToString("N1", CultureInfo.CurrentCulture) + " MB";
                }
                else if (size >= Math.Pow(1024, 3) && size < Math.Pow(1024, 4))
                {
                    return ((size)/Math.Pow(1024, 3)).ToString("N1", CultureInfo.CurrentCulture) + " GB";
                }
                else
                {
                    // Anything of 1024^4 bytes or more stays in TB, so very large sizes give large
                    // TB figures.
                    return ((size)/Math.Pow(1024, 4)).ToString("N1", CultureInfo.CurrentCulture) + " TB";
                }
            }
            return null;
        }

public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
{
throw new NotImplementedException();
}
}
}
