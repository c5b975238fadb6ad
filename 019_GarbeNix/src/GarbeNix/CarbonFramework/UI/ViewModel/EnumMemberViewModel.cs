namespace GarbeNix.CarbonFramework.UI.ViewModel
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;

    /// <summary>
    /// One member of an enum for a selection list: its value and its Description text (or its name).
    /// </summary>
    public class EnumMemberViewModel
    {
        public EnumMemberViewModel(object value, string description)
        {
            Value = value;
            Description = description;
        }

        public object Value { get; private set; }

        public string Description { get; private set; }

        public override string ToString()
        {
            return Description;
        }
    }

    /// <summary>
    /// Lists the members of an enum type as <see cref="EnumMemberViewModel"/>s.
    /// </summary>
    public static class EnumDataSource
    {
        public static IEnumerable<EnumMemberViewModel> FromType(Type enumType)
        {
            return Enum.GetValues(enumType).Cast<object>().Select(x =>
            {
                var attribute = enumType.GetField(x.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false).OfType<DescriptionAttribute>().FirstOrDefault();
                return new EnumMemberViewModel(x, attribute != null ? attribute.Description : x.ToString());
            }).ToList();
        }
    }
}
