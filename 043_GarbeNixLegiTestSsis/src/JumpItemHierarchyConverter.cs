using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Converter that converts instances of <see cref="SsisItem" /> to 
    /// appropriate icons.
    /// </summary>
    /// <seealso cref="System.Windows.Data.IValueConverter" />
    class JumpItemHierarchyConverter : IValueConverter
    {
        /// <summary>
        /// Gets or sets the package icon.
        /// </summary>
        /// <value>The package icon.</value>
        public Geometry PackageIcon
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the task icon.
        /// </summary>
        /// <value>The task icon.</value>
        public Geometry TaskIcon
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the event handler icon.
        /// </summary>
        /// <value>The event handler icon.</value>
        public Geometry EventHandlerIcon
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the property icon.
        /// </summary>
        /// <value>The property icon.</value>
        public Geometry PropertyIcon
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the folder icon.
        /// </summary>
        /// <value>The folder icon.</value>
        public Geometry FolderIcon
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the variable icon.
        /// </summary>
        /// <value>The variable icon.</value>
        public Geometry VariableIcon
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the connection manager icon.
        /// </summary>
        /// <value>The connection manager icon.</value>
        public Geometry ConnectionManagerIcon
        {
            get;
            set;
        }

        /// <inheritdoc />
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Any value that is not an SsisItem, including null, falls through to the empty
            // geometry rather than throwing.
            var ssisItem = value as SsisItem;

            if (ssisItem != null)
            {
                // An item type with no case here, or a case whose icon property was never set,
                // yields no visible icon instead of an error.
                switch (ssisItem.ItemType)
                {
                    case SsisItemType.Package:
                        return this.PackageIcon;
                    case SsisItemType.Task:
                        return this.TaskIcon;
                    case SsisItemType.EventHandler:
                        return this.EventHandlerIcon;
                    case SsisItemType.Property:
                        return this.PropertyIcon;
                    case SsisItemType.Folder:
                        return this.FolderIcon;
                    case SsisItemType.Variable:
                        return this.VariableIcon;
                    case SsisItemType.ConnectionManager:
                        return this.ConnectionManagerIcon;
                }
            }

            // Geometry.Empty is returned instead of null so the bound path still renders, just
            // with nothing drawn.
            return Geometry.Empty;
        }

        /// <inheritdoc />
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The binding is one way only, because an icon cannot be mapped back to the item it
            // came from.
            throw new NotSupportedException();
        }
    }
}
