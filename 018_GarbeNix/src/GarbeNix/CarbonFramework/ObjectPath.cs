/*
 * Splits an object path string into ObjectPathItem segments, each a name and an optional bracketed
 * condition. The parser in the second namespace does the splitting with a one-pass state machine.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace GarbeNix.CarbonFramework
{
    public class ObjectPathItem
    {
        public ObjectPathItem(string path, string condition)
        {
            this.Path = path;
            this.Condition = condition;
        }

        public string Condition { get; private set; }
        public string Path { get; private set; }
    }
}

namespace CarbonComparison
{
    internal static class ObjectPathParser
    {
        /// <summary>
        /// Lazy: nothing, including the read of path, runs until the result is enumerated.
        /// Separators inside quotes or brackets do not split. Example: a/b[x="p/q"]/c gives
        /// ("a",""), ("b","x=\"p/q\"") and ("c","").
        /// </summary>
        internal static IEnumerable<GarbeNix.CarbonFramework.ObjectPathItem> ParseObjectPath(string path)
        {
            StringBuilder name = new StringBuilder();
            StringBuilder condition = new StringBuilder();
            char[] pathChars = path.ToCharArray();
            int offset = 0;
            bool inQuotes = false;
            bool inCondition = false;

            while (offset < pathChars.Length)
            {
                char current = pathChars[offset++];
                if (inQuotes)
                {
                    // Quoted text goes to whichever buffer is active; only inside a condition are
                    // the quote marks themselves kept.
                    offset = ProcessQuotes(current, offset, pathChars, inCondition ? condition : name, inCondition, ref inQuotes);
                }
                else if (inCondition)
                {
                    if (current == '"')
                    {
                        inQuotes = true;
                        condition.Append('"');
                    }
                    else if (current == ']')
                    {
                        // Characters after the closing bracket and before the next separator go
                        // back into the name, so b[x]y gives name "by".
                        inCondition = false;
                    }
                    else
                    {
                        condition.Append(current);
                    }
                }
                else
                {
                    switch (current)
                    {
                        case '"':
                            inQuotes = true;
                            continue;
                        case '[':
                            inCondition = true;
                            continue;
                        case '/':
                        case '\\':
                            // Empty segments are skipped, so leading, trailing or doubled
                            // separators yield nothing; "/." gives the single item ".".
                            if (name.Length > 0)
                            {
                                yield return new GarbeNix.CarbonFramework.ObjectPathItem(name.ToString(), condition.ToString());
                                name.Length = 0;
                                condition.Length = 0;
                            }
                            continue;
                    }

                    name.Append(current);
                }
            }

            // Flushes the last segment, which has no trailing separator. An unclosed quote or
            // bracket simply runs to the end of the string.
            if (name.Length > 0)
            {
                yield return new GarbeNix.CarbonFramework.ObjectPathItem(name.ToString(), condition.ToString());
            }
        }

        /// <summary>
        /// Handles one character inside quotes and returns the next offset. A doubled quote writes
        /// one literal quote and moves past the second. Example: "x""y" becomes x"y.
        /// </summary>
        private static int ProcessQuotes(char current, int offset, char[] pathChars, StringBuilder output, bool includeQuotes, ref bool inQuotes)
        {
            if (current == '"')
            {
                if (offset < pathChars.Length && pathChars[offset] == '"')
                {
                    offset++;
                    output.Append('"');
                }
                else
                {
                    if (includeQuotes)
                    {
                        output.Append('"');
                    }
                    inQuotes = false;
                }
            }
            else
            {
                output.Append(current);
            }

            return offset;
        }
    }
}
