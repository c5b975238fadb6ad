namespace GarbeNix.Common.Providers.Ssrs
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using System.IO;
	using System.Linq;
	using System.Xml.Linq;

	using GarbeNix.Common.Helper;
	using GarbeNix.Common.Serialization;

	/// <summary>
	/// Represents a serializable Reporting Services report parameter.
	/// </summary>
	public class SsrsReportParameter : IXElementSerializable
	{
		/// <summary>
		/// The element name.
		/// </summary>
		private const string ElementName = "ReportParameter";

		/// <summary>
		/// The name attribute.
		/// </summary>
		private const string NameAttribute = "name";

		/// <summary>
		/// The value element
		/// </summary>
		private const string ValueElement = "Value";

		/// <summary>
		/// The values element
		/// </summary>
		private const string ValuesElement = "Values";

		/// <summary>
		/// Gets the name of the parameter.
		/// </summary>
		/// <value>
		/// The name of the parameter.
		/// </value>
		public string Name { get; private set; }

		/// <summary>
		/// Gets the values.
		/// </summary>
		/// <value>
		/// The values.
		/// </value>
		public IList<string> Values { get; private set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="SsrsReportParameter"/> class.
		/// </summary>
		/// <param name="parameter">The parameter.</param>
		public SsrsReportParameter(SsrsReportParameter parameter)
		{
			if (parameter == null)
			{
				throw new ArgumentNullException("parameter");
			}
			Name = parameter.Name;
			// Makes a copy of the values list, so changes to the copy do not affect the source
			// parameter.
			Values = new List<string>(parameter.Values);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SsrsReportParameter"/> class.
		/// </summary>
		/// <param name="parameter">The parameter.</param>
		public SsrsReportParameter(ReportServer2010WebService.ItemParameter parameter)
		{
			if (parameter == null)
			{
				throw new ArgumentNullException("parameter");
			}
			Name = parameter.Name;
			// A server parameter with no defaults starts with an empty list, never a null one.
			Values = new List<string>(parameter.DefaultValues ?? new string[0]);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SsrsReportParameter"/> class.
		/// </summary>
		/// <param name="name">The name.</param>
		/// <param name="values">The values.</param>
		public SsrsReportParameter(string name, IEnumerable<string> values)
		{
			Name = name;
			// A null name is accepted here, but ToXElement and later serialization may not handle
			// it.
			Values = new List<string>(values ?? Enumerable.Empty<string>());
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SsrsReportParameter" /> class.
		/// </summary>
		/// <param name="element">The element.</param>
		public SsrsReportParameter(XElement element)
		{
			// The list must exist before FromXElement, which only appends to it.
			Values = new List<string>();
			FromXElement(element);
		}

		/// <summary>
		/// To serialize the object to an <see cref="T:System.Xml.Linq.XElement"/>
		/// </summary>
		/// <returns>
		/// A serialized <see cref="T:System.Xml.Linq.XElement"/> of the current object.
		/// </returns>
		public XElement ToXElement()
		{
			// Produces <ReportParameter
			// name="…"><Values><Value>…</Value></Values></ReportParameter>. FromXElement reads
			// exactly this shape back.
			return new XElement(ElementName,
				Name.ToXAttribute(NameAttribute),
				SerializeChildList(ValuesElement, Values));
		}

		/// <summary>
		/// Serializes the child list.
		/// </summary>
		/// <param name="name">The name.</param>
		/// <param name="list">The list.</param>
		/// <returns>Serialized child list.</returns>
		private static XElement SerializeChildList(string name, IEnumerable<string> list)
		{
			XElement element = new XElement(name);
			foreach (string item in list)
			{
				element.Add(new XElement(ValueElement, item));
			}
			return element;
		}

		/// <summary>
		/// To deserialize the required information from the element.
		/// </summary>
		/// <param name="element">The internal deserialized element..</param>
		/// <exception cref="T:System.ArgumentNullException">If a required parameter is null.</exception>
		/// <exception cref="T:System.IO.InvalidDataException">If conventional data is not expected in the <see cref="T:System.Xml.Linq.XElement"/>.</exception>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "ReportParameter", Justification = "Is correct.")]
		public void FromXElement(XElement element)
		{
			if (element == null)
			{
				throw new ArgumentNullException("element");
			}
			if (element.Name != ElementName)
			{
				throw new InvalidDataException(string.Format(
					CultureInfo.CurrentCulture,
					"Deserializing failed - expected a {0} element, but received a {1} element.",
					ElementName,
					element.Name));
			}

			// A missing name attribute is an error. An empty name attribute is accepted.
			if (!element.StoreChildAttribute(NameAttribute, x => Name = x))
			{
				throw new InvalidDataException(string.Format(
					CultureInfo.CurrentCulture,
					"Deserializing failed - element did not contain the expected '{0}' attribute.",
					NameAttribute));
			}

			XElement valuesElement = element.Element(ValuesElement);
			if (valuesElement == null)
			{
				// The message names the "Value" element even though the missing element is
				// "Values".
				throw new InvalidDataException(string.Format(
					CultureInfo.CurrentCulture,
					"Deserializing failed - element did not contain the expected '{0}' element.",
					ValueElement));
			}

			// Every child counts, whatever its name, and values are appended to any already
			// present. If this method is called twice, the values are duplicated.
			foreach (XElement valueElement in valuesElement.Elements())
			{
				Values.Add(valueElement.Value);
			}
		}
	}
}
