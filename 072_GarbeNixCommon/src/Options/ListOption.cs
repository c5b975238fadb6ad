/*
 * Option whose value is a list of items, each converted to and from its own child XML element by
 * delegates given to the constructor. ToXElement nests one child per item under ElementName.
 * FromXElement rebuilds the list from every direct child, in document order.
 */
namespace GarbeNix.Common.Options
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Xml.Linq;

    using GarbeNix.Common.Helper;

    public class ListOption<T> : Option<List<T>>
    {
        private readonly Func<XElement, T> _fromXElement;
        private readonly Func<T, XElement> _toXElement;

        public ListOption([Localizable(false)] string elementName, string title, string description, IEnumerable<T> values, Func<T, XElement> toXElement, Func<XElement, T> fromXElement)
            : base(elementName, title, description, null)
        {
            _toXElement = toXElement;
            _fromXElement = fromXElement;
            Value = new List<T>(values);
        }

        public override XElement ToXElement()
        {
            var element = new XElement(ElementName);

            Value.Each(n => element.Add(_toXElement(n)));
            return element;
        }

        public override void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Unlike the base reader, this records no load warning: an exception from
            // _fromXElement propagates to the caller, and an element with no children gives an
            // empty list.
            Value = new List<T>(element.Elements().Select(n => _fromXElement(n)));
        }

        public override void Accept(IOptionVisitor visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }

            visitor.Visit(this);
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }

            // ListOptions<T>() is generic, so each item type T is registered through its own call.
            group.ListOptions<T>().Add(this);
        }
    }
}
