using System;

namespace ZENMEFEN.Common
{
    /// <summary>
    /// One entry of an SSIS store folder listing: a folder (ItemType "Folder") or a package.
    /// </summary>
    public class SsisStoreItem
    {
        public DateTime DateCreated { get; set; }

        public DateTime DateModified { get; set; }

        public string ItemType { get; set; }

        public long Size { get; set; }

        public string Text { get; set; }

        /// <summary>
        /// The item's full path in the store.
        /// </summary>
        public object Value { get; set; }
    }
}
