/*
 * A named option category with a small image, whose groups are the container's own contents.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Options
{
    public class OptionCategory : OptionContainer<IOptionGroup>, IOptionCategory
    {
        public OptionCategory([Localizable(false)] string elementName, string title, string description, Image smallImage)
            : base(elementName, title, description)
        {
            SmallImage = smallImage;
        }

        public IEnumerable<IOptionGroup> Groups
        {
            // Returns the category itself rather than a copy, so it always reflects the
            // container's current groups.
            get { return this; }
        }

        public Image SmallImage { get; private set; }
    }
}
