/*
 * Picks a vector icon for an SsasItem by its ItemType, from four Geometry properties assigned on
 * the converter instance. Cube, Database, Dimension and Table each map to their own property.
 * IntermediateNode, other values and sources that are not an SsasItem give Geometry.Empty. An icon
 * property left unset makes Convert return null for that item type. The conversion works in one
 * direction only.
 */
using System;
using System.Globalization;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using GarbeNix.LegiTest.Ssas.Enums;
using GarbeNix.LegiTest.Ssas.Helpers;

namespace GarbeNix.LegiTest.Ssas.Converters
{
    [SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses", Justification = "False positive.")]
    public class SsasItemIconConverter : IValueConverter
    {
        private Geometry _cubeIcon;
        private Geometry _databaseIcon;
        private Geometry _dimensionIcon;
        private Geometry _tableIcon;

        /// <summary>
        /// These are plain field-backed properties with no change notification, so assigning one
        /// after bindings have run affects only later Convert calls.
        /// </summary>
        public Geometry CubeIcon
        {
            get
            {
                return _cubeIcon;
            }
            set
            {
                _cubeIcon = value;
            }
        }

        public Geometry DatabaseIcon
        {
            get
            {
                return _databaseIcon;
            }
            set
            {
                _databaseIcon = value;
            }
        }

        public Geometry DimensionIcon
        {
            get
            {
                return _dimensionIcon;
            }
            set
            {
                _dimensionIcon = value;
            }
        }

        public Geometry TableIcon
        {
            get
            {
                return _tableIcon;
            }
            set
            {
                _tableIcon = value;
            }
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Starts as Geometry.Empty, so a null or non-SsasItem value still returns an empty
            // shape rather than null.
            var result = Geometry.Empty;

            var item = value as SsasItem;
            if (item != null)
            {
                switch (item.ItemType)
                {
                    case SsasItemType.Cube:
                        result = CubeIcon;
                        break;
                    case SsasItemType.Database:
                        result = DatabaseIcon;
                        break;
                    case SsasItemType.Dimension:
                        result = DimensionIcon;
                        break;
                    case SsasItemType.Table:
                        result = TableIcon;
                        break;
                    default:
                        result = Geometry.Empty;
                        break;
                }
            }

            return result;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // An icon cannot be mapped back to an item, so a two-way binding through this
            // converter throws here.
            throw new NotSupportedException();
        }
    }
}
