namespace GarbeNix.DataGeneration.Models
{
	using System.Xml.Linq;
	using Common.Serialization;

	/// <summary>
	///    Base <b>DataGenerator</b> execution settings.
	/// </summary>
	public abstract class DataGeneratorSettings : IXElementSerializable
	{
		/// <summary>
		///    Converts the current state of the object to an <see cref="XElement" /> representation.
		/// </summary>
		public abstract XElement ToXElement();

		/// <summary>
		///    Assigns the state of the object from an XML element.
		/// </summary>
		/// <param name="element">
		///    Element to pull object state data from.
		/// </param>
		public abstract void FromXElement(XElement element);
	}
} // GarbeNix.DataGeneration.Models
