using System;
using System.Runtime.Serialization;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Sql.TabularData
{
	/// <summary>
	/// DataContract for a field of tabular data.
	/// </summary>
	[Serializable]
	[DataContract]
	public class TabularDataField : IXElementSerializable
	{
		/// <summary>
		/// These element and attribute names form the XML shape; changing them breaks reading of
		/// data written earlier.
		/// </summary>
		private const string XelementNameFieldName = "Name";
		private const string XelementNameFirstSibling = "TabularDataField";
		private const string XelementNameTypeName = "TypeName";

		#region Constructors
		/// <summary>
		/// Initializes a new instance of the <see cref="TabularDataField"/> class.
		/// </summary>
		public TabularDataField()
		{
		}
		#endregion

		#region Public Properties

		[DataMember(Name = "name")]
		public string Name { get; set; }

		[DataMember(Name = "type")]
		public string TypeName { get; set; }

		#region Implementation of IXElementSerializable
		/// <summary>
		/// Initializes an instance of the item from an XElement
		/// </summary>
		public void FromXElement(XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException("element");
			}

			// Missing attributes are read through the helper; what it returns for an absent
			// attribute decides whether Name stays null.
			Name = element.GetChildAttributeValue(XelementNameFieldName);
			TypeName = element.GetChildAttributeValue(XelementNameTypeName);
		}

		/// <summary>
		/// Writes the instance to an XElement
		/// </summary>
		public XElement ToXElement()
		{
			// Null properties are written as empty attributes, so after a round trip a null comes
			// back as "" rather than null.
			return new XElement(XelementNameFirstSibling,
				Name != null
					? Name.ToXAttribute(XelementNameFieldName)
					: string.Empty.ToXAttribute(XelementNameFieldName),
				TypeName == null
					? string.Empty.ToXAttribute(XelementNameTypeName)
					: TypeName.ToXAttribute(XelementNameTypeName));
		}
		#endregion
		#endregion
	}
}
