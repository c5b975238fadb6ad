/*
 * Represents one entry of a change list: a type, a main text and any number of sub-texts. These
 * map to and from an item element, and the sub-texts become subItem children in list order.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
	public class UpdateItem : IXElementSerializable
	{
		public UpdateItem()
		{ 
		}

		[SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "subTexts", 
			Justification = "Is correct.")]
		public UpdateItem(UpdateType updateType, string text, IEnumerable<string> subTexts)
		{
			if (subTexts == null) { throw new ArgumentNullException("subTexts"); }
			// An empty text is rejected like a null one, both with ArgumentNullException. The
			// subTexts sequence is copied into a new list.
			if (String.IsNullOrEmpty(text)) { throw new ArgumentNullException("text"); }

			UType = updateType;
			Text = text;
			SubTexts = new List<string>(subTexts);
		}

		public UpdateType UType { get; set; }
		
		public string Text { get; set; }

		[SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "SubTexts", 
			Justification = "Is correct.")]
		public IList<string> SubTexts { get; private set; }

		public XElement ToXElement()
		{
			XElement element = new XElement(
				"item",
				Text.ToXAttribute("text"),
				UType.ToXAttribute("type"));

			// Each sub-text becomes its own subItem element, so a list of two strings yields two
			// children and an empty list yields none.
			SubTexts.Each(text => element.Add(new XElement("subItem", text)));

			return element;
		}

		public void FromXElement(XElement element)
		{
			if (element == null) { throw new ArgumentNullException("element"); }

			Text = element.GetChildAttributeValue("text");
			element.ParseChildAttribute(
				"type",
				XAttributeParsers.Enumeration<UpdateType>(
					value => UType = value));

			// The list is replaced rather than cleared, so sub-texts from an earlier load don't
			// remain.
			SubTexts = new List<string>();

			element.Elements("subItem").Each(
				ele => SubTexts.Add(ele.Value));
		}
	}
}
