/*
 * Maps RowDelimiter values to the characters used when reading and the strings used when writing.
 */
using System;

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
                // CrLf maps to the single character '\n' because this method can return only one
                // character; the full pair is returned by ToWriteableString.
                case RowDelimiter.CrLf:
                    return '\n';
                // Any value outside the three cases, such as an undefined integer cast to the
                // enum, throws ArgumentException.
                default:
                    throw new ArgumentException("Invalid RowDelimiter enum value");
            }
        }

        public static string ToWriteableString(this RowDelimiter delimiter)
        {
            switch (delimiter)
            {
                case RowDelimiter.CarriageReturn:
                    return "\r";
                case RowDelimiter.LineFeed:
                    return "\n";
                case RowDelimiter.CrLf:
                    return "\r\n";
                default:
                    throw new ArgumentException("Invalid RowDelimiter enum value");
            }
        }
    }
}
