using System.Collections.Generic;
using System.Globalization;

namespace GarbeNix.TaskFactory.Components
{
    /// <summary>
    /// Names a new input or output: the prefix and a number, counting up from the given one until the
    /// name is not taken.
    /// </summary>
    internal static class NameGenerator
    {
        public static string GenerateUniqueName(string prefix, int number, ICollection<string> usedNames)
        {
            string name = string.Format(CultureInfo.InvariantCulture, "{0} {1}", prefix, number);
            while (usedNames.Contains(name))
            {
                number++;
                name = string.Format(CultureInfo.InvariantCulture, "{0} {1}", prefix, number);
            }

            return name;
        }
    }
}
