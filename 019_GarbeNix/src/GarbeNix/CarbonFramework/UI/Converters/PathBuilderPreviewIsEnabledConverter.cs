/*
 * Enables the path preview only when both bound values are true bools: values[0] says the preview
 * is out of date and values[1] says the path can be followed. A null array, fewer than two values,
 * or a non-bool in either slot gives false, and extra values are ignored.
 */
namespace GarbeNix.CarbonFramework.UI.Converters
{
    using System;
    using System.Windows.Data;
    using System.Globalization;

    public class PathBuilderPreviewIsEnabledConverter : IMultiValueConverter
    {
        #region IMultiValueConverter Implementation

        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            if (values == null || values.Length < 2)
            {
                return false;
            }

            bool? previewIsDirty = values[0] as bool?;
            bool? pathIsFollowable = values[1] as bool?;

            if (!previewIsDirty.HasValue || !pathIsFollowable.HasValue)
            {
                return false;
            }

            return previewIsDirty.Value && pathIsFollowable.Value;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion ## IMultiValueConverter Implementation ##
    }
}
