using System;
using System.Xml.Linq;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.DataComparison.Helper
{
    /// <summary>
    /// Provides helper methods for building comparer data settings.
    /// </summary>
    public static class ValidationColumnHelper
    {
        private const string SettingsElementName = "Settings";

        /// <summary>
        /// Builds the XML string for a comparer data element.
        /// </summary>
        /// <param name="comparisonType">The type of the comparison.</param>
        /// <param name="comparerData">The comparer data.</param>
        /// <returns>The XML string.</returns>
        public static string BuildComparerDataXmlString(
            ValueComparisonType comparisonType,
            object comparerData)
        {
            if (comparerData == null)
            {
                throw new ArgumentNullException("comparerData");
            }

            // Only the two tolerance comparisons carry comparer data; other values of the enum
            // yield an empty string, although null data is still rejected first.
            switch (comparisonType)
            {
                case ValueComparisonType.WithinFixedTolerance:
                    // The attribute value is the string form of comparerData produced by LINQ to
                    // XML, for example <Settings fixedTolerance="0.5" /> for 0.5.
                    return new XElement(
                        SettingsElementName,
                        new XAttribute("fixedTolerance", comparerData)).ToString();
                case ValueComparisonType.WithinPercentageTolerance:
                    return new XElement(
                        SettingsElementName,
                        new XAttribute("percentageTolerance", comparerData)).ToString();
            }

            return string.Empty;
        }

        /// <summary>
        /// Builds the XML string for a comparer data element.
        /// </summary>
        /// <param name="comparisonType">The type of the comparison.</param>
        /// <param name="trimSpaces">if set to <c>true</c> [trim spaces].</param>
        /// <param name="ignoreCase">if set to <c>true</c> [ignore case].</param>
        /// <param name="ignoreLineEndings">if set to <c>true</c> [ignore line endings].</param>
        /// <returns>The XML string.</returns>
        public static string BuildComparerDataXmlString(
            ValueComparisonType comparisonType,
            bool trimSpaces,
            bool ignoreCase,
            bool ignoreLineEndings)
        {
            // Only exact-value and string-match comparisons use text options; all three flags are
            // written, for example <Settings trimSpaces="true" ignoreCase="false"
            // ignoreLineEndings="false" />.
            if (comparisonType == ValueComparisonType.ExactValue ||
                comparisonType == ValueComparisonType.StringMatch)
            {
                return new XElement(
                    SettingsElementName,
                    new XAttribute("trimSpaces", trimSpaces),
                    new XAttribute("ignoreCase", ignoreCase),
                    new XAttribute("ignoreLineEndings", ignoreLineEndings)).ToString();
            }

            // An empty string stands for no settings for any other comparison type.
            return string.Empty;
        }
    }
}
