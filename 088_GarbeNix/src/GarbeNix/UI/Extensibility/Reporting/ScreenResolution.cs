/*
 * Holds a width and height pair and converts it to and from a "ScreenResolution" element with
 * "width" and "height" attributes.
 */
namespace GarbeNix.UI.Extensibility.Reporting
{
    using System.Xml.Linq;
    using System.ComponentModel;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Serialization;

    [Localizable(false)]
    public class ScreenResolution : IXElementSerializable
    {
        #region Constructors and Destructors
        /// <summary>
        /// Needed for XElement deserialization
        /// </summary>
        public ScreenResolution()
        {
        }
        /// <summary>
        /// Note the parameter order: width comes first, height second.
        /// </summary>
        public ScreenResolution(int width, int height)
        {
            this.Height = height;
            this.Width = width;
        }

        #endregion

        #region Public Properties
        public int Height { get; private set; }

        public int Width { get; private set; }
        #endregion

        #region Public Methods
        /// <summary>
        /// Unlike the other FromXElement methods, this one does not check element for null. Each
        /// attribute is parsed independently through its own setter callback.
        /// </summary>
        public void FromXElement(XElement element)
        {
            element.ParseChildAttribute("width", XAttributeParsers.Int32(x => this.Width = x));
            element.ParseChildAttribute("height", XAttributeParsers.Int32(x => this.Height = x));
        }

        public XElement ToXElement()
        {
            return new XElement("ScreenResolution", this.Width.ToXAttribute("width"), this.Height.ToXAttribute("height"));
        }
        #endregion
    }
}
