using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Options
{
    /// <summary>
    /// An option that stores a list of values.
    /// </summary>
    /// <typeparam name="T">Any type that can be converted to Xml using the delegate <paramref name="toXElement"/></typeparam>
    public class ListOption<T> : Option<List<T>>
    {
        /// <summary>
        /// The delegate that is used to convert T from Xml
        /// </summary>
        private readonly Func<XElement, T> fromXElement;

        /// <summary>
        /// The delegate that is used to convert T to Xml
        /// </summary>
        private readonly Func<T, XElement> toXElement;

        /// <summary>
        /// Initializes a new instance of the <see cref="ListOption{T}" /> class.
        /// </summary>
        /// <param name="elementName">The element name that is stored in the xml file</param>
        /// <param name="title">The title that is shown when the option is shown</param>
        /// <param name="description">The description that describes the option</param>
        /// <param name="values">the values to start the list with.</param>
        /// <param name="toXElement">The function to call to turn T into an XElement</param>
        /// <param name="fromXElement">The function to call to turn an XElement into a T</param>
        public ListOption([Localizable(false)] string elementName, string title, string description, IEnumerable<T> values, Func<T, XElement> toXElement, Func<XElement, T> fromXElement)
            : base(elementName, title, description, null)
        {
            // Converters are not null-checked here; a null one fails only when saving or loading.
            this.toXElement = toXElement;
            this.fromXElement = fromXElement;

            // Copies the starting values; a null sequence throws here. The null passed as default
            // means no default list exists.
            Value = new List<T>(values);
        }

        /// <summary>
        /// Accepts the provided option visitor
        /// </summary>
        /// <param name="visitor">The Option visitor.</param>
        public override void Accept(IOptionVisitor visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }

            visitor.Visit(this);
        }

        /// <summary>
        /// Adds this option to the specified group.
        /// </summary>
        /// <param name="group">group the option is added to</param>
        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            group.ListOptions<T>().Add(this);
        }

        /// <summary>
        /// Deserializes the specified element into the <see cref="ListOption{T}.Value">value</see>
        /// </summary>
        /// <param name="element">The element.</param>
        public override void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Every child element is converted, whatever its name; a bad child is not caught and
            // aborts the whole load.
            Value = new List<T>(element.Elements().Select(c => fromXElement(c)));
        }

        /// <summary>
        /// Serializes this instance.
        /// </summary>
        public override XElement ToXElement()
        {
            var returnValue = new XElement(ElementName);

            // Child order follows list order, and loading restores the same order.
            Value.Each(c => returnValue.Add(toXElement(c)));

            return returnValue;
        }
    }
}
