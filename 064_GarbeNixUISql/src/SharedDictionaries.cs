/*
 * Lazily creates a style resource dictionary from this assembly's XAML and one Strings instance,
 * caching each in a static field so later accesses return the same object.
 */
#region Using Directives

using System;
using System.Windows;
using GarbeNix.UI.Sql.Properties;

#endregion

namespace GarbeNix.UI.Sql
{
    public static class SharedDictionaries
    {
        private static ResourceDictionary globalStyleDictionary;
        private static Strings strings;

        public static ResourceDictionary GlobalStyleDictionary
        {
            get
            {
                // If the loaded root isn't a ResourceDictionary, the cast yields null and the load
                // is tried again on the next access.
                return globalStyleDictionary ?? (globalStyleDictionary = Application.LoadComponent(new Uri("/GarbeNix.UI.Sql;component/GlobalStyleDictionary.xaml", UriKind.Relative)) as ResourceDictionary);
            }
        }

        public static Strings Strings
        {
            get
            {
                return strings ?? (strings = new Strings());
            }
        }
    }
}
