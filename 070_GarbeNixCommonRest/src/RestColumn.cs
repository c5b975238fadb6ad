using System;
using System.Xml.Linq;

namespace GarbeNix.Common.Rest
{
    /// <summary>
    /// Represents a non-serialized metadata about a JSON token.
    /// </summary>
    public class RestColumn
    {
        /// <summary>
        /// Gets/Sets the name of the element in the XML column.
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Gets/Sets the data type for the element in the XML column.
        /// </summary>
        public Type DataType { get; set; }
        /// <summary>
        /// Gets/Sets the path of the element in the XML column.
        /// </summary>
        public string TokenPath { get; set; }
        /// <summary>
        /// Creates a new instance of the <see cref="RestColumn" /> type.
        /// </summary>
        public RestColumn()
        {
            // Defaults used both by new columns and when FromXElement receives null.
            Name = "New Column";
            DataType = typeof(string);
            TokenPath = "Path";
        }

        /// <summary>
        /// Creates a <see cref="RestColumn"/> from an <see cref="XElement"/>.
        /// </summary>
        /// <param name="element">The <see cref="XElement"/> containing the information to build the <see cref="RestColumn"/> with.</param>
        /// <returns>A new <see cref="RestColumn"/> based off of the <paramref name="element"/>.</returns>
        public static RestColumn FromXElement(XElement element)
        {
            RestColumn restColumn = new RestColumn();

            // A null element yields a column with the defaults instead of throwing.
            if (element == null)
            {
                return restColumn;
            }

            // A missing attribute throws a NullReferenceException. Type.GetType returns null for
            // an unresolvable name, which ToXElement later writes back as string.
            restColumn.Name = element.Attribute("Name").Value;
            restColumn.DataType = Type.GetType(element.Attribute("DataType").Value);
            restColumn.TokenPath = element.Attribute("TokenPath").Value;

            return restColumn;
        }

        /// <summary>
        /// Creates an <see cref="XElement"/> from the <see cref="RestColumn"/>.
        /// </summary>
        /// <returns>An <see cref="XElement"/> based off of the <see cref="RestColumn"/>.</returns>
        public XElement ToXElement()
        {
            return new XElement("RestColumn",
                new XAttribute("Name", Name),
                new XAttribute("DataType", DataType != null && DataType.Assembly != typeof(string).Assembly ? DataType.AssemblyQualifiedName : (object)(DataType ?? typeof(string))),
                new XAttribute("TokenPath", TokenPath ?? string.Empty));
        }
    }
}
