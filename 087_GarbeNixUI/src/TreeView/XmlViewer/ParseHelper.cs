/*
 * Splits an XML fragment into three strings as long as the input, meant to be drawn over one
 * another in three colors. Each character goes into exactly one of them, and the other two get a
 * space at that position. The characters < > / = and quote marks go to delimiters, text between
 * quotes goes to values, and everything else, spaces and element text included, goes to names.
 */
using System.Text;

namespace GarbeNix.UI.TreeView.XmlViewer
{
    internal static class ParseHelper
    {
        public static void Parse(string xml, out string names, out string values, out string delimiters)
        {
            var delimitersBuilder = new StringBuilder();
            var valuesBuilder = new StringBuilder();
            var namesBuilder = new StringBuilder();

            // xml must not be null.
            var arr = xml.ToCharArray();

            for (var i = 0; i < arr.Length; i++)
            {
                var c = arr[i];

                // For <a x="1"/>, names holds a and x, values holds 1 at position 6, and
                // delimiters holds < = " " / > at their own positions.
                switch (c)
                {
                    case '<':
                    case '>':
                    case '/':
                    case '=':
                        delimitersBuilder.Append(c);
                        valuesBuilder.Append(' ');
                        namesBuilder.Append(' ');
                        break;

                    case '"':
                        delimitersBuilder.Append(c);
                        valuesBuilder.Append(' ');
                        namesBuilder.Append(' ');

                        // Inside quotes every character, < > / = included, goes to values up to
                        // the closing quote; an unterminated quote sends the rest of the input to
                        // values.
                        while (i + 1 < arr.Length)
                        {
                            i++;
                            c = arr[i];

                            if (c == '"')
                            {
                                delimitersBuilder.Append(c);
                                valuesBuilder.Append(' ');
                                namesBuilder.Append(' ');
                                break;
                            }

                            delimitersBuilder.Append(' ');
                            valuesBuilder.Append(c);
                            namesBuilder.Append(' ');
                        }


                        break;
                    default:
                        delimitersBuilder.Append(' ');
                        valuesBuilder.Append(' ');
                        namesBuilder.Append(c);
                        break;
                }
            }

            delimiters = delimitersBuilder.ToString();
            values = valuesBuilder.ToString();
            names = namesBuilder.ToString();
        }
    }
}
