/*
 * Pairs one UpdateVersion with the list of change items for it. They are written as an update
 * element holding a version child and an items child, and read back the same way.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
	public class UpdateVersionWithUpdateItems : IXElementSerializable
	{
		public UpdateVersionWithUpdateItems()
		{
		}

		public UpdateVersionWithUpdateItems(UpdateVersion version, IEnumerable<UpdateItem> updateItems)
		{
			if (version == null) { throw new ArgumentNullException("version"); }

			Version = version;
			// A null item sequence is accepted and becomes an empty list. Only version is
			// required.
			UpdateItems = new List<UpdateItem>(updateItems ?? Enumerable.Empty<UpdateItem>());
		}

		public UpdateVersion Version { get; set; }

		public IList<UpdateItem> UpdateItems { get; private set; }

		public XElement ToXElement()
		{
			return new XElement(
				"update",
				Version.ToXElement("version"),
				UpdateItems.ToXElement("items"));
		}

		public void FromXElement(XElement element)
		{
			Version = element.DeserializeChild("version", new UpdateVersion()); 

			UpdateItems = new List<UpdateItem>();
			element.DeserializeChildElements("items", UpdateItems);
		}
	}
}
