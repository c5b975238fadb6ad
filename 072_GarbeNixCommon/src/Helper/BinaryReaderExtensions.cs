using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;

namespace GarbeNix.Common.Helper {
	/// <summary>
	/// Extension methods for <see cref="BinaryReader"/>.
	/// </summary>
	public static class BinaryReaderExtensions {
		/// <summary>
		/// Reads the time span.
		/// </summary>
		/// <param name="reader">The reader.</param>
		/// <returns> A <see cref="TimeSpan"/>.</returns>
		public static TimeSpan ReadTimeSpan(this BinaryReader reader) {
			if(reader == null) throw new ArgumentNullException("reader");
			// Reads the Int64 tick count written by the TimeSpan Write overload.
			return new TimeSpan(reader.ReadInt64());
		}

		/// <summary>
		/// Returns a <see cref="DateTime"/> read from <paramref name="reader"/>.
		/// </summary>
		/// <param name="reader">The reader.</param>
		/// <returns> A <see cref="DateTime"/>.</returns>
		public static DateTime ReadDateTime(this BinaryReader reader) {
			if(reader == null) throw new ArgumentNullException("reader");
			// Only ticks are stored, so Kind comes back Unspecified; a UTC value keeps its ticks
			// but not its Kind.
			return new DateTime(reader.ReadInt64());
		}

		/// <summary>
		/// Returns a <see cref="Guid"/> read from <paramref name="reader"/>.
		/// </summary>
		/// <param name="reader">The reader.</param>
		/// <returns> A <see cref="Guid"/>.</returns>
		public static Guid ReadGuid(this BinaryReader reader) {
			if(reader == null) throw new ArgumentNullException("reader");
			// Sixteen bytes in ToByteArray order. If fewer remain, the Guid constructor throws
			// ArgumentException.
			return new Guid(reader.ReadBytes(16));
		}

		/// <summary>
		/// Returns a <see cref="string"/> that is nullable, read from <paramref name="reader"/>.
		/// </summary>
		/// <param name="reader">The reader.</param>
		/// <returns> A <see cref="string"/> or <see langword="null" />.</returns>
		public static string ReadNullableString(this BinaryReader reader) {
			if(reader == null) throw new ArgumentNullException("reader");
			// The leading bool flags presence. False means null with nothing more to read,
			// matching WriteNullableString.
			return reader.ReadBoolean() ? reader.ReadString() : null;
		}

		/// <summary>
		/// Returns a <see cref="Nullable{T}"/> of <typeparamref name="T"/> that is nullable, read from <paramref name="reader"/> using <paramref name="read"/>.
		/// </summary>
		/// <typeparam name="T">The type of the nullable value.</typeparam>
		/// <param name="reader">The reader.</param>
		/// <param name="read">The method used to read the nullable value.</param>
		/// <returns> A <see cref="Nullable{T}"/>.</returns>
		public static T? ReadNullable<T>(this BinaryReader reader, Func<BinaryReader, T> read) where T : struct {
			if(reader == null) throw new ArgumentNullException("reader");
			// Same flag layout as the writer's nullable Write; read runs only when the flag is
			// true.
			return reader.ReadBoolean() ? read(reader) : default(T?);
		}

		/// <summary>
		/// Returns a byte array read from <paramref name="reader"/>.
		/// </summary>
		/// <param name="reader">The reader.</param>
		/// <returns> A byte array.</returns>
		public static byte[] ReadByteArray(this BinaryReader reader) {
			if(reader == null) throw new ArgumentNullException("reader");
			// A negative count makes the array allocation throw OverflowException.
			var count = reader.ReadInt32();
			var array = new byte[count];
			// If the stream ends before count bytes, the tail of the array stays zero.
			var countRead = 0;
			int n;
			while(countRead < count && (n = reader.Read(array, countRead, count - countRead)) > 0) countRead += n;
			return array;
		}

		/// <summary>
		/// Returns a <see cref="IList{T}"/> read from <paramref name="reader"/> using <paramref name="read"/>.
		/// </summary>
		/// <typeparam name="T">The type of the list items.</typeparam>
		/// <param name="reader">The reader.</param>
		/// <param name="read">The method used to read each item. Takes <paramref name="reader"/> as a parameter and should return a <typeparamref name="T"/>.</param>
		/// <returns> A <see cref="IList{T}"/></returns>
		public static IList<T> ReadList<T>(this BinaryReader reader, Func<BinaryReader, T> read) {
			if(reader == null) throw new ArgumentNullException("reader");
			if(read == null) throw new ArgumentNullException("read");
			// Count first, then exactly count items, matching WriteList. A negative count makes
			// the List constructor throw.
			var count = reader.ReadInt32();
			var list = new List<T>(count);

			for(var i = 0; i < count; i++) {
				list.Add(read(reader));
			}

			return list;
		}
	}//class
}//namespace
