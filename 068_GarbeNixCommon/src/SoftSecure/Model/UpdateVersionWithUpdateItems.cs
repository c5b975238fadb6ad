/*
 * Bundles one UpdateVersion with the UpdateItem entries that belong to it and serializes both as
 * children of a single element. The constructor copies the given sequence into a new List, and
 * FromXElement replaces the list before filling it, so the list is never shared with a caller. The
 * setter is private, so callers can change the list's contents but cannot swap the list itself.
 */
namespace GarbeNix.Common.SoftSecure.Model
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Xml.Linq;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Serialization;

    public class UpdateVersionWithUpdateItems : IXElementSerializable
    {
        private IList<UpdateItem> updateItems;
        private UpdateVersion version;

        public UpdateVersionWithUpdateItems()
        {
        }

        public UpdateVersionWithUpdateItems(
            UpdateVersion version, IEnumerable<UpdateItem> updateItems)
        {
            if (version == null)
            {
                throw new ArgumentNullException("version");
            }

            this.Version = version;
            // Because the sequence is copied, later changes to the caller's collection are not
            // seen here; a null sequence gives an empty list.
            this.UpdateItems = new List<UpdateItem>(updateItems ?? Enumerable.Empty<UpdateItem>());
        }

        public IList<UpdateItem> UpdateItems
        {
            get
            {
                return this.updateItems;
            }
            private set
            {
                this.updateItems = value;
            }
        }

        public UpdateVersion Version
        {
            get
            {
                return this.version;
            }
            set
            {
                this.version = value;
            }
        }

        public void FromXElement(XElement element)
        {
            this.Version = element.DeserializeChild("update-version", new UpdateVersion());

            // A new list is created before DeserializeChildElements fills it, so loading never
            // appends to items from an earlier state.
            this.UpdateItems = new List<UpdateItem>();

            element.DeserializeChildElements(
                "updates", this.UpdateItems);
        }

        /// <summary>
        /// Version and UpdateItems are used without null checks; an instance made with the empty
        /// constructor and never loaded has both null.
        /// </summary>
        public XElement ToXElement()
        {
            return new XElement("update-version-with-update-items",
                this.Version.ToXElement("update-version"),
                this.UpdateItems.ToXElement("updates"));
        }
    }
}
