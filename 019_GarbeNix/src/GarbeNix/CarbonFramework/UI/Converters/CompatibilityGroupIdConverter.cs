/*
 * Translates between a compatibility group id and its descriptive name, looking both up in the
 * well-known compatibility group register. A missing, non-Guid or unregistered id is shown as
 * NoneDescription. A name with no matching group turns back into null, or into Guid.Empty when the
 * target type is Guid.
 */
namespace GarbeNix.CarbonFramework.UI.Converters
{
    using System;
    using System.Linq;
    using System.Windows.Data;
    using System.Globalization;

    using GarbeNix.CarbonFramework.UI.Properties;

    public class CompatibilityGroupIdConverter : IValueConverter
    {
        private string _noneDescription;

        #region Constructor

        public CompatibilityGroupIdConverter()
        {
            // Defaults to a resource string, which the public setter can replace.
            NoneDescription = Strings.CompatibilityGroupIdConverter_None;
        }

        #endregion ## Constructor ##

        #region Public Properties

        public string NoneDescription
        {
            get { return this._noneDescription; }
            set { this._noneDescription = value; }
        }

        #endregion ## Public Properties ##

        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The as Guid? cast unboxes a boxed Guid, while null or any other type leaves id
            // without a value.
            Guid? id = value as Guid?;

            if (!id.HasValue)
            {
                return NoneDescription;
            }

            return GetName((Guid)id);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            string name = value as string;

            if (name != null)
            {
                Guid? id = GetId(name);

                // A non-nullable Guid target cannot hold null, so an unknown name becomes
                // Guid.Empty there.
                if (targetType == typeof(Guid))
                {
                    return id.HasValue ? id.Value : Guid.Empty;
                }

                return id;
            }

            if (targetType == typeof(Guid))
            {
                return Guid.Empty;
            }

            return null;
        }

        #endregion ## IValueConverter Members ##

        #region Private Methods

        private static Guid? GetId(string name)
        {
            // Names match case-insensitively and the first match wins, so "Default" and "DEFAULT"
            // resolve to the same group.
            var group = WellKnownRegister.CompatibilityGroups.All.FirstOrDefault(x => string.Equals(x.DescriptiveName, name, StringComparison.OrdinalIgnoreCase));

            return group == null ? (Guid?)null : group.CompatibilityGroupId;
        }

        private string GetName(Guid compatibilityGroupId)
        {
            var group = WellKnownRegister.CompatibilityGroups.All.FirstOrDefault(x => x.CompatibilityGroupId == compatibilityGroupId);

            if (group == null)
            {
                return NoneDescription;
            }

            return group.DescriptiveName;
        }

        #endregion ## Private Methods ##
    }
}
