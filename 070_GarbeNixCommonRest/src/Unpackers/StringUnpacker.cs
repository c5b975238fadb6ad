/*
 * Pulls values out of plain-text responses with regular expressions. UnpackData turns the whole
 * text into one row keyed by column name, taking each column's value from the regex group whose
 * number that column maps to, or storing the raw text under the column mapped to 0 when no pattern
 * is given. GetSingleValue reads one value from text, given a pattern with an optional group
 * number appended after SingleValueTokenDelimiter. Both build a fresh Regex on each call and keep
 * no state between calls.
 */
namespace GarbeNix.Common.Rest.Unpackers
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Text.RegularExpressions;

    public class StringUnpacker : IUnpacker
    {
        /// <summary>
        /// Separates the pattern from the group number in a tokenPath, so "id=(\d+)~::~1" means
        /// pattern "id=(\d+)" and group 1.
        /// </summary>
        public const string SingleValueTokenDelimiter = @"~::~";

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "StringUnpacker")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "1#")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "0#")]
        public IList<Dictionary<string, object>> UnpackData(Dictionary<string, string> columns, string regExPattern, string packedData)
        {
            // Scratch output for the TryParse check below; its value is never read.
            int val;

            if (string.IsNullOrEmpty(packedData))
            {
                throw new ArgumentNullException("packedData");
            }

            if (columns == null)
            {
                throw new ArgumentNullException("columns");
            }

            // Every column value must parse as an integer group number, and all bad ones are
            // gathered so that one exception names each of them, one per line.
            var invalidColumns = columns.Where(x => !int.TryParse(x.Value, out val)).ToList();

            if (invalidColumns.Any())
            {
                throw new ArgumentException(
                    string.Join(
                        "\r\n",
                        invalidColumns.Select(x => string.Format(CultureInfo.InvariantCulture, "Column '{0}' has an invalid index value of '{1}'.", x.Key, x.Value)).ToArray()));
            }
            
            var result = new List<Dictionary<string, object>>();

            if (string.IsNullOrEmpty(regExPattern))
            {
                // if no regEx is supplied then we will treat the packed data as a single value. However, we do need a column with an index of zero for the single value of the packed data
                var columnDeffinition = columns.FirstOrDefault(x => Convert.ToInt32(x.Value, CultureInfo.InvariantCulture) == 0);

                // FirstOrDefault yields a default pair with a null key when no column maps to 0,
                // and this comparison detects that case.
                if (columnDeffinition.Equals(default(KeyValuePair<string, string>)))
                {
                    throw new UnpackerException("Could not find a column with an index of zero. A column with an index of zero is required when there isn't a regular expression pattern supplied to the constructor of the StringUnpacker class.");
                }

                var row = new Dictionary<string, object> { { columnDeffinition.Key, packedData } };
                result.Add(row);
            }
            else
            {
                // Only the first match is used, so the result always holds exactly one row; for
                // example, pattern "(\w+),(\d+)" on "Bob,42" with Name→1 and Age→2 gives Name
                // "Bob" and Age "42", while a column mapped to 0 gets the whole match "Bob,42".
                var regex = new Regex(regExPattern);
                var match = regex.Match(packedData);
                var row = new Dictionary<string, object>();

                foreach (var column in columns)
                {
                    var regExGroupIndex = Convert.ToInt32(column.Value, CultureInfo.InvariantCulture);

                    // A group number greater than the group count stores null for that column
                    // instead of failing.
                    if (regExGroupIndex > match.Groups.Count)
                    {
                        row.Add(column.Key, null);
                    }
                    else
                    {
                        try
                        {
                            var regexValue = match.Groups[regExGroupIndex].Value;

                            row.Add(column.Key, regexValue);
                        }
                        catch (Exception ex)
                        {
                            // Any other failure while reading the group is rewrapped with the
                            // column's index text and the original message.
                            throw new UnpackerException(
                                string.Format(
                                    CultureInfo.InvariantCulture,
                                    "Could not get value for Regex Index '{0}'. Error was '{1}'",
                                    column.Value,
                                    ex.Message));
                        }
                    }
                }

                result.Add(row);
            }

            return result;
        }
        /// <summary>
        /// Null data throws, but empty data or an empty tokenPath returns the data unchanged
        /// without running a regex.
        /// </summary>
        public object GetSingleValue(string data, string tokenPath)
        {
            if (data == null)
            {
                throw new ArgumentNullException("data");
            }

            if (string.IsNullOrEmpty(data))
            {
                return data;
            }

            // if no tokenPath is supplied then simple return the data
            if (string.IsNullOrEmpty(tokenPath))
            {
                return data;
            }

            var tokens = Regex.Split(tokenPath, SingleValueTokenDelimiter);

            string regExPattern;

            int groupIndex = 0;

            // With no delimiter the whole match, group 0, is returned; with one, any tokens after
            // the second are ignored.
            if (tokens.Length == 1)
            {
                // assume the token is a regEx pattern to match against the data. Assume the default value of group index as it hasn't been passed in
                regExPattern = tokenPath;
            }
            else
            {
                // the second value of the delimited token will be the group index
                regExPattern = tokens[0];

                // get the group index value as it has been passed in
                if (!int.TryParse(tokens[1], out groupIndex))
                {
                    throw new UnpackerException(string.Format(CultureInfo.InvariantCulture, "The group index value for the regex pattern is invalid. Anything after {0} should be an integer value that references the group index of the regex pattern.", SingleValueTokenDelimiter));
                }
            }

            // For example, data "id=42" with path "id=(\d+)~::~1" returns "42", while the path
            // "id=(\d+)" alone returns "id=42".
            var regex = new Regex(regExPattern);
            var match = regex.Match(data);

            if (groupIndex > match.Groups.Count)
            {
                // if the group index is out of range then simply return the data. 
                return data;
            }

            try
            {
                return match.Groups[groupIndex].Value;
            }
            catch (Exception e)
            {
                // The message repeats both the data and the token path so the failing input can be
                // seen.
                throw new UnpackerException(string.Format(CultureInfo.InvariantCulture, "Could not get value with data '{0}' and pattern of '{1}'. Error was '{2}'", data, tokenPath, e.Message));
            }
        }
    }
}
