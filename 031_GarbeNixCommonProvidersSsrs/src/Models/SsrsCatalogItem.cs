using System;
using System.Collections.ObjectModel;

namespace GarbeNix.Common.Providers.Ssrs.Models
{
    /// <summary>
    /// The kinds of item that a report server catalog holds, as SsrsItemTypeConverter reads them from a TypeName.
    /// </summary>
    public enum SsrsItemType
    {
        Unknown,
        Root,
        Folder,
        Site,
        Report,
        DataSource,
        DataSet,
        LinkedReport,
        Model,
        Component,
        Resource,
        Image,
        Text
    }

    /// <summary>
    /// Turns a report server TypeName (such as "Report" or "DataSource") into an <see cref="SsrsItemType"/>.
    /// </summary>
    public static class SsrsItemTypeConverter
    {
        /// <summary>
        /// Converts the type name; a blank or unknown name gives <see cref="SsrsItemType.Unknown"/>.
        /// </summary>
        public static SsrsItemType Convert(string typeName)
        {
            SsrsItemType itemType;
            if (!string.IsNullOrWhiteSpace(typeName) && Enum.TryParse(typeName.Trim(), true, out itemType))
            {
                return itemType;
            }

            return SsrsItemType.Unknown;
        }
    }

    /// <summary>
    /// An item of a report server catalog; a folder holds its children.
    /// </summary>
    public class SsrsCatalogItem : ObservableCollection<SsrsCatalogItem>
    {
        public string Name { get; set; }

        public string Path { get; set; }

        public string Description { get; set; }

        public bool Hidden { get; set; }

        public SsrsItemType ItemType { get; set; }

        public string VirtualPath { get; set; }
    }
}
