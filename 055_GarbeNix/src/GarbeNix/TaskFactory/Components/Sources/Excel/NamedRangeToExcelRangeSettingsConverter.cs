/*
 * Turns an Excel range reference such as 'Sheet 1'!$B$3:$AA$10 into ExcelRangeSettings holding
 * column numbers counted from 1 for A, plus the row numbers as written. Convert matches the text
 * with a regular expression, takes only the first match, and passes the two column-letter groups
 * through ColumnNameToNum; the sheet name is matched but not kept.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    using System;
    using System.Text.RegularExpressions;

    public static class NamedRangeToExcelRangeSettingsConverter
    {
        private const int FileNamePresent = 2;
        private const int JustSheetName = 3;
        private const int Start = 4;
        private const int End = 5;
        /// <summary>
        /// The pattern is not anchored, so it can match inside longer text, and each coordinate
        /// needs a $ before both its column and its row.
        /// </summary>
        private const string RangeRegex = @"'?([A-Za-z0-9\|\-\+@#\$\^&\(\)_\.,!\s]+)'?!\$([A-Za-z]+)\$([0-9]+):\$([A-Za-z]+)\$([0-9]+)";

        public static ExcelRangeSettings Convert(string namedRange)
        {
            var rangeExpression = new Regex(RangeRegex);
            var matches = rangeExpression.Matches(namedRange);
            if (matches.Count == 0)
            {
                throw new ArgumentException(
                    "Named range was in an invalid format. Format should be 'Sheet Name'!$A1:E28.");   
            }

            var match = matches[0];
            var startCol = ColumnNameToNum(match.Groups[2].Value);
            var startRow = System.Convert.ToInt32(match.Groups[3].Value);
            var endCol = ColumnNameToNum(match.Groups[4].Value);
            var endRow = System.Convert.ToInt32(match.Groups[5].Value);

            return new ExcelRangeSettings
                       {
                           ColumnStart = startCol,
                           RowStart = startRow,
                           ColumnEnd = endCol,
                           RowEnd = endRow
                       };
        }

        /// <summary>
        /// Reads the letters as base 26 with A as 1, in either case: for AA, sum goes 1, then 1 +
        /// 26 = 27.
        /// </summary>
        private static int ColumnNameToNum(string columnName)
        {
            var sum = 0;
            for (var i = 0; i < columnName.Length; i++)
            {
                sum = (char.ToUpperInvariant(columnName[i]) - 64) + (26 * sum);
            }

            return sum;
        }
    }
}
