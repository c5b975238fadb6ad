/*
 * Turns a SqlServerVersion value into the localized SSIS label shown through WPF bindings by
 * looking each known version up in the resource strings. The conversion works in one direction
 * only.
 */
namespace GarbeNix.UI.Sql.Converters
{
    using System;
    using Common.Enums;
    using System.Globalization;
    using System.Windows.Data;

    /// <summary>
    /// Converts an instance of <see cref="SqlServerVersion"/> to its associated SSIS string representation
    /// </summary>
    public class SsisVersionDisplayFromSqlServerVersionConverter : IValueConverter
    {
        #region Public Methods and Operators

        /// <inheritdoc />
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Input that is not a SqlServerVersion, including null, is passed back unchanged, so
            // the binding still displays whatever it was given.
            if (!(value is SqlServerVersion))
            {
                return value;
            }

            var sqlVersion = (SqlServerVersion)value;

            switch (sqlVersion)
            {
                // This case yields an explanatory message instead of a version label.
                case SqlServerVersion.UnknownDueToPasswordEncryption:
                    return Properties.Strings.UnknownDueToPasswordEncryption;
                case SqlServerVersion.Sql2000:
                    return Properties.Strings.Ssis2000;
                case SqlServerVersion.Sql2005:
                    return Properties.Strings.Ssis2005;
                case SqlServerVersion.Sql2008:
                    return Properties.Strings.Ssis2008;
                case SqlServerVersion.Sql2012:
                    return Properties.Strings.Ssis2012;
                case SqlServerVersion.Sql2014:
                    return Properties.Strings.Ssis2014;
                case SqlServerVersion.Sql2016:
                    return Properties.Strings.Ssis2016;
                case SqlServerVersion.Sql2017:
                    return Properties.Strings.Ssis2017;
                // Any member without a mapped resource string falls back to its enum member name.
                default:
                    return sqlVersion.ToString();
            }
        }

        /// <inheritdoc />
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Only one-way bindings are supported. A two-way binding that writes back would throw
            // here.
            throw new NotImplementedException();
        }

        #endregion
    }
}
