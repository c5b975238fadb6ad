namespace GarbeNix.CarbonFramework.UI.Converters
{
    using System;
    using System.Globalization;
    using System.Windows;
    using System.Windows.Data;
    using System.Windows.Media;

    /// <summary>
    /// Base of the converters that turn a provider item into the geometry of its icon. The icon is
    /// the Geometry resource whose key is the provider's UniqueId (as text).
    /// </summary>
    public abstract class ProviderGeometryConverterBase<T> : IValueConverter where T : class
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return this.GetGeometry(value as T);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }

        protected abstract Geometry GetGeometry(T item);

        protected Geometry GetGeometryForProviderUniqueId(Guid uniqueId)
        {
            var application = Application.Current;
            return (application != null ? application.TryFindResource(uniqueId.ToString()) as Geometry : null) ?? Geometry.Empty;
        }
    }
}
