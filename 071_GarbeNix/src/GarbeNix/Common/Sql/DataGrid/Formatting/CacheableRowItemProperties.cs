/*
 * Holds the display choices that ObjectFormatter reads when it turns cell values into text and
 * text back into values. The constructor sets a default for each format, and Clone gives a caller
 * its own copy to change.
 */
namespace GarbeNix.Common.Sql.DataGrid.Formatting
{
    using GarbeNix.Common.Sql.DataGrid.Formatting.DataFormats;
    using System;

    [Serializable]
    public class CacheableRowItemProperties
    {
        /// <summary>
        /// TrimTrailingSpaces is not set here, so it starts false and strings keep their trailing
        /// whitespace.
        /// </summary>
        public CacheableRowItemProperties()
        {
            // Defaults
            this.BitFormat = DataFormatBit.OneZero;
            this.DateTimeFormat = DataFormatDateTime.IsoSeparated;
            this.DecimalFormat = DataFormatDecimal.Default;
            this.IntFormat = DataFormatInt.Normal;
            this.FloatFormat = DataFormatFloat.Default;
            this.NullFormat = DataFormatNull.Classic;
            this.BinaryFormat = DataFormatBinary.Hexadecimal;
        }

        public DataFormatBinary BinaryFormat { get; set; }

        public DataFormatBit BitFormat { get; set; }

        public DataFormatDateTime DateTimeFormat { get; set; }

        public DataFormatDecimal DecimalFormat { get; set; }

        public DataFormatFloat FloatFormat { get; set; }

        public DataFormatInt IntFormat { get; set; }

        public DataFormatNull NullFormat { get; set; }

        public bool TrimTrailingSpaces { get; set; }

        public CacheableRowItemProperties Clone()
        {
            // MemberwiseClone makes a shallow copy of every property value in one step.
            return (CacheableRowItemProperties)this.MemberwiseClone();
        }
    }
}
