/*
 * Named, titled category of option groups with a small image; the category is itself an
 * OptionContainer of IOptionGroup.
 */
namespace GarbeNix.Common.Options
{
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;

    public class OptionCategory : OptionContainer<IOptionGroup>, IOptionCategory
    {
        public OptionCategory([Localizable(false)] string elementName, string title, string description, Image smallImage)
            : base(elementName, title, description)
        {
            SmallImage = smallImage;
        }

        public IEnumerable<IOptionGroup> Groups
        {
            // Returns the container itself, so enumerating Groups walks the groups held by the
            // base class.
            get { return this; }
        }

        public Image SmallImage { get; private set; }
    }
}
