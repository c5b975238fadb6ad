namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    using System;
    using System.Text.RegularExpressions;

    /// <summary>
    /// Converter that converts a named range as it appears in Excel into an <see cref="ExcelRangeSettings"/> object
    /// </summary>
    public static class NamedRangeToExcelRangeSettingsConverter
    {
        /// <summary>
        /// Group 1 holds the sheet name, which the conversion never reads, so the cell groups start
        /// at 2.
        /// </summary>
        private const int CellStartLetterGroupIndex = 2;
        private const int CellStartNumberGroupIndex = 3;
        private const int CellEndLetterGroupIndex = 4;
        private const int CellEndNumberGroupIndex = 5;
        private const string NamedRangeExpression =
            @"'?([A-Za-z0-9\|\-\+@#\$\^&\(\)_\.,!\s]+)'?!\$([A-Za-z]+)\$([0-9]+):\$([A-Za-z]+)\$([0-9]+)";
        /// <summary>
        /// Convert a named range as it appears in Excel into an <see cref="ExcelRangeSettings"/> object
        /// </summary>
        /// <param name="namedRange">Named range</param>
        /// <returns><see cref="ExcelRangeSettings"/></returns>
        public static ExcelRangeSettings Convert(string namedRange)
        {
            var rex = new Regex(NamedRangeExpression);
            var matches = rex.Matches(namedRange);

            // Only a sheet name followed by absolute references such as $A$1:$E$28 matches;
            // relative references like A1:E28 are rejected here.
            if (matches.Count == 0)
            {
                throw new ArgumentException(
                    "Named range was in an invalid format. Format should be 'Sheet Name'!$A1:E28.");
            }

            // Only the first match is used; any further ranges in the input are ignored.
            var match = matches[0];

            var cellStartColumn = ConvertExcelCellLettersToNumericValue(
                match.Groups[CellStartLetterGroupIndex].Value);
            // Row numbers are 1-based as typed in Excel; digits beyond Int32 range throw
            // OverflowException.
            var cellStartRow = System.Convert.ToInt32(match.Groups[CellStartNumberGroupIndex].Value);

            var cellEndColumn = ConvertExcelCellLettersToNumericValue(
                match.Groups[CellEndLetterGroupIndex].Value);
            var cellEndRow = System.Convert.ToInt32(match.Groups[CellEndNumberGroupIndex].Value);

            return new ExcelRangeSettings 
            {
                ColumnStart = cellStartColumn, 
                RowStart = cellStartRow, 
                ColumnEnd = cellEndColumn, 
                RowEnd = cellEndRow
            };
        }

        private static int ConvertExcelCellLettersToNumericValue(string cellLetters)
        {
            var returnValue = 0;

            foreach (var c in cellLetters)
            {
                // Base-26 with no zero digit, so A=1, Z=26, AA=27 and AE=1*26+5=31. Lowercase
                // letters, which the pattern also accepts, map as their uppercase forms.
                returnValue = ((int)(char.ToUpperInvariant(c)) - 'A' + 1) + 26 * returnValue;
            }

            return returnValue;
        }
    }
}
