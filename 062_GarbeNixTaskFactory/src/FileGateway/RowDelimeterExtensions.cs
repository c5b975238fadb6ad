/*
 * Converts the RowDelimiter setting to the single character the delimited reader splits rows on,
 * and to the exact text written between rows.
 */
using System;
using GarbeNix.TaskFactory.FileGateway.FileReaderSettings;

namespace GarbeNix.TaskFactory.FileGateway
{
    public static class RowDelimeterExtensions
    {
        public static char ToChar(this RowDelimiter delimiter)
        {
            switch (delimiter)
            {
                case RowDelimiter.CarriageReturn:
                    return '\r';
                case RowDelimiter.LineFeed:
                    return '\n';
                case RowDelimiter.CrLf:
                    // The reader takes one character, so CrLf maps to its final '\n'.
                    return '\n';
            }

            throw new ArgumentException("Invalid RowDelimiter enum value");
        }

        public static string ToWriteableString(this RowDelimiter delimiter)
        {
            switch (delimiter)
            {
                case RowDelimiter.CarriageReturn:
                    return"\r";
                case RowDelimiter.LineFeed:
                    return "\n";
                case RowDelimiter.CrLf:
                    return "\r\n";
            }

            // Any value outside the three named members throws, for example an integer cast to
            // RowDelimiter.
            throw new ArgumentException("Invalid RowDelimiter enum value");
        }
    }
}
