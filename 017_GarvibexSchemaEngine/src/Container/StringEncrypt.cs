/*
 * Turns a string into a reversible string of hex digits and back. Encrypt inverts each character
 * against 255, writes it as two uppercase hex digits and swaps each digit through a fixed table.
 * Decrypt reverses the swap, pairs the digits back into values and inverts them again, so the two
 * calls round-trip each other.
 */
using System.Text;
using System;
using System.Globalization;

namespace Garvibex.SchemaEngine.Container
{
	/// <summary>
	/// Simple obfuscation of strings: each character is inverted, written as hex
	/// and the hex digits are then substituted.
	/// </summary>
	public static class StringEncrypt
	{
		public static string Encrypt(string sourcex)
		{
			// A null input is treated as empty and yields an empty result.
			var source = sourcex ?? string.Empty;
			var chars = source.ToCharArray();
			var hex = new StringBuilder(32768);
			for (var i = 0; i < source.Length; i++)
			{
				int b = chars[i];
				// For example 'A' (65) becomes 190, written as "BE"; code points above 255 go
				// negative and produce more than two hex digits.
				b = 255 - b;
				hex.Append(ConvertToHex(b));
			}
			var hexStr = hex.ToString();
			hexStr = hexStr.ToUpperInvariant();
			var rotted = hexStr.ToCharArray();
			var crypted = new StringBuilder(32768);
			for (var i = 0; i < hexStr.Length; i++)
			{
				var h = rotted[i];
				var ch = '0';
				switch (h)
				{
					case '0':
						ch = '8';
						break;
					case '1':
						ch = '9';
						break;
					case '2':
						ch = '6';
						break;
					case '3':
						ch = '7';
						break;
					case '4':
						ch = '2';
						break;
					case '5':
						ch = '3';
						break;
					case '6':
						ch = '4';
						break;
					case '7':
						ch = '5';
						break;
					case '8':
						ch = 'E';
						break;
					case '9':
						ch = 'F';
						break;
					case 'A':
						ch = '0';
						break;
					case 'B':
						ch = '1';
						break;
					case 'C':
						ch = 'B';
						break;
					case 'D':
						ch = 'A';
						break;
					case 'E':
						ch = 'D';
						break;
					case 'F':
						ch = 'C';
						break;
				}
				crypted.Append(ch);
			}
			// every character is two hex bytes
			return crypted.ToString();
		}

		private static string ConvertToHex(int src)
		{
			// PadLeft keeps values below 16 at two digits, e.g. 10 gives "0A", so each character
			// in the range 0–255 takes exactly two digits.
			return src.ToString("X", CultureInfo.InvariantCulture).PadLeft(2, '0');
		}

		public static string Decrypt(string sourcex)
		{
			var source = sourcex ?? string.Empty;
			var count = 0;
			var master = ' ';
			// Input is uppercased so that lowercase digits still match the switch; characters
			// outside the table fall through as '0'.
			var chars = source.ToUpperInvariant().ToCharArray();
			var decrypted = new StringBuilder(32768);
			for (var i = 0; i < source.Length; i++)
			{
				var h = chars[i];
				var ch = '0';
				switch (h)
				{
					case '8':
						ch = '0';
						break;
					case '9':
						ch = '1';
						break;
					case '6':
						ch = '2';
						break;
					case '7':
						ch = '3';
						break;
					case '2':
						ch = '4';
						break;
					case '3':
						ch = '5';
						break;
					case '4':
						ch = '6';
						break;
					case '5':
						ch = '7';
						break;
					case 'E':
						ch = '8';
						break;
					case 'F':
						ch = '9';
						break;
					case '0':
						ch = 'A';
						break;
					case '1':
						ch = 'B';
						break;
					case 'B':
						ch = 'C';
						break;
					case 'A':
						ch = 'D';
						break;
					case 'D':
						ch = 'E';
						break;
					case 'C':
						ch = 'F';
						break;
				}
				// count alternates between 0 and 1: master holds the first digit of each pair and
				// the second digit completes the value, so a trailing odd digit is dropped.
				if (count == 0)
				{
					master = ch;
				}
				else
				{
					var b = (char)(ConvertFromHex(master) * 16 + ConvertFromHex(ch));
					decrypted.Append(b);
				}
				count++;
				if (count == 2) count = 0;
			}
			var decryptFirst = decrypted.ToString();
			var result = new StringBuilder(32768);
			var encoded = decryptFirst.ToCharArray();
			for (var i = 0; i < decryptFirst.Length; i++)
			{
				int pos = encoded[i];
				// Inverting against 255 again undoes Encrypt's first step, e.g. 190 returns to 65.
				pos = 255 - pos;
				var b = (char)pos;
				result.Append(b);
			}
			return result.ToString();
		}

		private static int ConvertFromHex(char src)
		{
			int cc = src;
			// Codes 65 and up are letters, so 'A' (65) minus 55 gives 10; digits subtract 48, so
			// '7' gives 7.
			if (cc >= 65)
			{
				return (cc - 55);
			}
			return (cc - 48);
		}
	}
}
