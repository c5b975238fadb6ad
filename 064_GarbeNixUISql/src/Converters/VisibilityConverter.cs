namespace GarbeNix.UI.Sql.Converters
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Windows;
    using System.Windows.Data;

    /// <summary>
    /// Converts object to a Visibility or a Visibility parameter to a boolean
    /// parameter.
    /// </summary>
    public class VisibilityConverter : IValueConverter
    {
        #region Public Methods and Operators

        /// <summary>
        /// Conversion with support for flagging a condition so <see cref="Visibility.Visible"/> is shown when the target is <c>false</c> instead of being <c>true</c>.
        /// </summary>
        /// <param name="value">
        /// Input is a <see cref="Nullable"/>
        /// </param>
        /// <param name="targetType">
        /// The target type of the conversion should be <see cref="Visibility"/>
        /// </param>
        /// <param name="parameter">
        /// A non-zero length string indictaing that <c>false</c> is the condition that should be flagged 
        /// </param>
        /// <param name="culture">
        /// The current culture
        /// </param>
        /// <returns>
        /// A visibility setting
        /// </returns>
        [SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "OK")]
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Only Visibility targets are handled. Any other target type gets UnsetValue, so the
            // binding falls back to its default.
            if (targetType == typeof(Visibility))
            {
                bool booleanParameter = false;
                // The parameter counts only when its text parses as true or false. "ShowWhenNull"
                // or any other text leaves hasParameter false.
                var hasParameter = parameter != null && bool.TryParse(parameter.ToString().ToLowerInvariant(), out booleanParameter);
                var val = value as bool?;
                if (val != null)
                {
                    var boolValue = val.Value;
                    if (hasParameter)
                    {
                        // Visible when the value equals the parameter. A parameter of "false"
                        // shows the element on false, while "true" behaves the same as no
                        // parameter.
                        return (boolValue && booleanParameter) || (!boolValue && !booleanParameter) ? Visibility.Visible : Visibility.Collapsed;
                    }

                    return boolValue ? Visibility.Visible : Visibility.Collapsed;
                }

                // Non-boolean values, including null, reach this point. By default an element is
                // shown when the value is non-null, and "ShowWhenNull" reverses that.
                if (parameter != null && 0 == string.Compare("ShowWhenNull", parameter.ToString(), StringComparison.OrdinalIgnoreCase))
                {
                    return value == null ? Visibility.Visible : Visibility.Collapsed;
                }

                return value != null ? Visibility.Visible : Visibility.Collapsed;
            }

            return DependencyProperty.UnsetValue;
        }

        /// <summary>
        /// Conversion lacks any support for converting collapsed state if the parm is turned on and the visibility is visible
        /// </summary>
        /// <param name="value">
        /// Input is a <see cref="Nullable"/>
        /// </param>
        /// <param name="targetType">
        /// Should be Visibility type
        /// </param>
        /// <param name="parameter">
        /// A non-zero length string indictaing that <c>false</c> is the condition that should be flagged 
        /// </param>
        /// <param name="culture">
        /// The current culture
        /// </param>
        /// <returns>
        /// A visibility setting
        /// </returns>
        [SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "OK")]
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            bool booleanParameter;
            // A missing or unparsable parameter is treated as true, meaning no inversion.
            if (parameter == null || !bool.TryParse(parameter.ToString().ToLowerInvariant(), out booleanParameter))
            {
                booleanParameter = true;
            }

            if (targetType == typeof(bool) || targetType == typeof(bool?))
            {
                var val = value as Visibility?;
                if (val == null)
                {
                    // Null or non-Visibility input yields false normally, and true when the
                    // parameter is false.
                    return !booleanParameter;
                }

                if (!booleanParameter)
                {
                    // When inverted, both Hidden and Collapsed map to true.
                    return val.Value != Visibility.Visible;
                }

                // Hidden counts as not visible, the same as Collapsed.
                return val.Value == Visibility.Visible;
            }

            // This branch mirrors Convert: it takes a bool and produces a Visibility, with the
            // same inversion rule.
            if (targetType == typeof(Visibility) || targetType == typeof(Visibility?))
            {
                var val = value as bool?;
                if (val == null)
                {
                    // A null or non-boolean value is shown only when the parameter is false.
                    return !booleanParameter ? Visibility.Visible : Visibility.Collapsed;
                }

                if (!booleanParameter)
                {
                    return !val.Value ? Visibility.Visible : Visibility.Collapsed;
                }

                return val.Value ? Visibility.Visible : Visibility.Collapsed;
            }

            return DependencyProperty.UnsetValue;
        }

        #endregion
    }
}
