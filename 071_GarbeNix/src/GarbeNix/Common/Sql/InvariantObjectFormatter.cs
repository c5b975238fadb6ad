/*
 * Converts values to and from culture-invariant text in the style of SQL literals, so that
 * numbers, booleans, byte arrays and null markers read the same on any machine. GetFormattedString
 * picks a rendering from the runtime type of the value. GetFormattedObject reverses it using a
 * target type from the caller, because the text alone does not say what type it held. The two
 * methods share no state and agree only through matching tokens such as "NULL", "0"/"1" and the
 * "0x" prefix.
 */
namespace GarbeNix.Common.Sql
{
   using System;
   using System.ComponentModel;
   using System.Data;
   using System.Data.SqlTypes;
   using System.Diagnostics.CodeAnalysis;
   using System.Globalization;
   using System.IO;
   using System.Text;
   using Microsoft.SqlServer.Types;
   using GarbeNix.Common.Sql.Helper;

   [ Localizable(false) ]
   public static class InvariantObjectFormatter
   {
      #region GetFormattedString

      /// <summary>
      /// Type checks run in order and the first match wins. A null reference yields an empty string
      /// while DBNull yields the literal NULL, so the two kinds of null stay distinguishable.
      /// </summary>
      public static string GetFormattedString( object value )
      {
         if(value == null)
         {
            return String.Empty;
         }
         if(value is DateTime)
         {
            return DateTimeFormatter.GetIsoTimeString((DateTime)value);
         }
         if(value is DBNull)
         {
            return "NULL";
         }
         // Byte arrays become an uppercase hex literal after a "0x" prefix, and an empty array
         // gives just "0x".
         byte[] byteStream = value as byte[];
         if(byteStream != null)
         {
            var builder = new StringBuilder(512);
            builder.Append("0x");
            bool first = true;
            int length = byteStream.Length;
            int lengthMinus = length - 1;
            for(int i = 0; i < length; i++)
            {
               // Every byte, leading zero bytes included, takes two digits, so {0x00, 0x0A, 0x05}
               // becomes "0x000A05".
               var piece = (byte)byteStream.GetValue(i);
               if(first)
               {
                  builder.Append(piece.ToString("X2", CultureInfo.InvariantCulture));
               }
               else if(piece > 0 || i == lengthMinus)
               {
                  builder.Append(piece.ToString("X", CultureInfo.InvariantCulture));
               }
               if(piece > 0)
               {
                  first = true;
               }
            }
            return builder.ToString();
         }
         if(value is bool)
         {
            // Booleans use bit notation, so true becomes "1" and false becomes "0".
            return (bool)value == false ? "0" : "1";
         }
         if(value is byte)
         {
            var piece = (byte)value;
            return piece.ToString(CultureInfo.InvariantCulture);
         }
         if(value is short)
         {
            var piece = (short)value;
            return piece.ToString(CultureInfo.InvariantCulture);
         }
         if(value is int)
         {
            return ((int)value).ToString(CultureInfo.InvariantCulture);
         }
         if(value is long)
         {
            var piece = (long)value;
            return piece.ToString(CultureInfo.InvariantCulture);
         }
         if(value is decimal)
         {
            var piece = (decimal)value;
            return piece.ToString(CultureInfo.InvariantCulture);
         }
         if(value is float)
         {
            var piece = (float)value;
            return piece.ToString(CultureInfo.InvariantCulture);
         }
         if(value is double)
         {
            var piece = (double)value;
            return piece.ToString(CultureInfo.InvariantCulture);
         }
         // The "B" format wraps the hyphenated hex digits in braces.
         if (value is Guid)
         {
             return ((Guid)value).ToString("B");
         }
         // Strings come back unquoted and unescaped. Any other type falls back to its own
         // ToString.
         var s = value as string;
         if (s==null)
             s = value.ToString();
         return s;
      }

      #endregion GetFormattedString

      #region GetFormattedObject

      /// <summary>
      /// The dataType argument alone decides how the text is parsed. Text that fails to parse
      /// raises the parser's exception instead of returning a default.
      /// </summary>
      [SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "Round tripping not needed")]
      public static object GetFormattedObject(string value, Type dataType)
      {
         if(value == null)
         {
            return null;
         }
         // This check runs before any type test, so the exact text NULL becomes DBNull even when
         // dataType is string, while "null" in lower case does not match.
         if(value == "NULL")
         {
            return DBNull.Value;
         }
         if(dataType == typeof(DateTime))
         {
            // The uppercase F specifiers make the fractional seconds optional, with up to seven
            // digits. Any other layout throws FormatException.
            return DateTime.ParseExact(value, "yyyyMMdd HH:mm:ss.FFFFFFF", CultureInfo.InvariantCulture);
         }
         if(dataType == typeof(byte[]))
         {
            // The prefix test ignores case, so "0X" is accepted. Text shorter than two characters
            // makes Substring throw ArgumentOutOfRangeException.
            if(value.Substring(0, 2).ToLowerInvariant() != "0x")
            {
               throw new InvalidDataException("Data format is invalid for byte stream.");
            }
            string inProgress;
            // An odd total length means an odd number of hex digits, so a zero is prepended to
            // complete the byte pairs: "0xA05" becomes "0A05" and parses to {0x0A, 0x05}.
            if (value.Length%2 == 1)
            {
               inProgress = '0' + value.Substring(2);
            }
            else
            {
               inProgress = value.Substring(2);
            }
            var stream = new byte[inProgress.Length / 2];
            for(var index = 0; index < (inProgress.Length / 2); index++)
            {
               stream[index] = byte.Parse(inProgress.Substring(index * 2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
            }
            return stream;
         }
         if(dataType == typeof(bool))
         {
            // Only the exact text "1" yields true; "0", "true" and anything else yield false.
            return value == "1";
         }
         if(dataType == typeof(byte))
         {
            return byte.Parse(value, CultureInfo.InvariantCulture);
         }
         if(dataType == typeof(short))
         {
            return short.Parse(value, CultureInfo.InvariantCulture);
         }
         if(dataType == typeof(int))
         {
            return int.Parse(value, CultureInfo.InvariantCulture);
         }
         if(dataType == typeof(long))
         {
            return long.Parse(value, CultureInfo.InvariantCulture);
         }
         if(dataType == typeof(decimal))
         {
            return decimal.Parse(value, CultureInfo.InvariantCulture);
         }
         if(dataType == typeof(float))
         {
            return float.Parse(value, CultureInfo.InvariantCulture);
         }
         if(dataType == typeof(double))
         {
            return double.Parse(value, CultureInfo.InvariantCulture);
         }
         if(dataType == typeof(Guid))
         {
            return new Guid(value);
         }
         // GetFormattedString has no branch for these spatial and hierarchy types, so their text
         // reaches this method from their ToString form.
         if (dataType == typeof (SqlGeography))
         {
             return SqlGeography.Parse(new SqlString(value));
         }
         if (dataType == typeof(SqlGeometry))
         {
            return SqlGeometry.Parse(new SqlString(value));
         }
         if (dataType == typeof(SqlHierarchyId))
         {
             return SqlHierarchyId.Parse(new SqlString(value));
         }
         // Any other dataType, string included, gets the input text back unchanged.
         return value;
      }

      #endregion GetFormattedObject
   }
}
