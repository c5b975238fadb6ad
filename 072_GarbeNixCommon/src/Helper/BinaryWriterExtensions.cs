using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;

namespace GarbeNix.Common.Helper {
	/// <summary>
	/// Extension methods for <see cref="BinaryWriter"/>.
	/// </summary>
	public static class BinaryWriterExtensions {
		/// <summary>
		/// Writes the time span.
		/// </summary>
		/// <param name="writer">The writer.</param>
		/// <param name="timeSpan">Time span.</param>
		public static void Write(this BinaryWriter writer, TimeSpan timeSpan) {
			if(writer == null) throw new ArgumentNullException("writer");
			// Eight bytes of ticks, read back by ReadTimeSpan.
			writer.Write(timeSpan.Ticks);
		}

		/// <summary>
		/// Writes the specified <paramref name="value"/> using <paramref name="writer"/>.
		/// </summary>
		/// <param name="writer">The writer.</param>
		/// <param name="value">The value.</param>
		public static void Write(this BinaryWriter writer, DateTime value) {
			if(writer == null) throw new ArgumentNullException("writer");
			// Only ticks are written; Kind is dropped and must be restored by the caller if
			// needed.
			writer.Write(value.Ticks);
		}

		/// <summary>
		/// Writes the specified <paramref name="value"/> using <paramref name="writer"/>.
		/// </summary>
		/// <param name="writer">The writer.</param>
		/// <param name="value">The value.</param>
		public static void Write(this BinaryWriter writer, Guid value) {
			if(writer == null) throw new ArgumentNullException("writer");
			// ToByteArray gives exactly 16 bytes, written without a length prefix, which is the
			// fixed size ReadGuid expects.
			writer.Write(value.ToByteArray());
		}

		/// <summary>
		/// Writes the specified <paramref name="value"/> to <paramref name="writer"/>, or writes <see langword="null"/>.
		/// </summary>
		/// <param name="writer">The writer.</param>
		/// <param name="value">The value.</param>
		public static void WriteNullableString(this BinaryWriter writer, string value) {
			if(writer == null) throw new ArgumentNullException("writer");
			// The presence flag comes first so ReadNullableString knows whether a string follows.
			// An empty string is written as present.
			writer.Write(value != null);
			if(value != null) writer.Write(value);
		}

		/// <summary>
		/// Writes the specified nullable value to <paramref name="writer"/> using <paramref name="write"/>, or writes <see langword="null"/>.
		/// </summary>
		/// <typeparam name="T">The type of the nullable value.</typeparam>
		/// <param name="writer">The writer.</param>
		/// <param name="nullable">The nullable value.</param>
		/// <param name="write">The method used to write the nullable value.</param>
		public static void Write<T>(this BinaryWriter writer, T? nullable, Action<BinaryWriter, T> write) where T : struct {
			if(writer == null) throw new ArgumentNullException("writer");
			if(write == null) throw new ArgumentNullException("write");
			// Same flag layout as WriteNullableString; write runs only when a value exists, and
			// the reader must mirror it.
			writer.Write(nullable.HasValue);
			if(nullable.HasValue) write(writer, nullable.Value);
		}

		/// <summary>
		/// Writes the specified <paramref name="value"/> to <paramref name="writer"/>.
		/// </summary>
		/// <param name="writer">The writer.</param>
		/// <param name="value">The value.</param>
		public static void WriteByteArray(this BinaryWriter writer, byte[] value) {
			if(writer == null) throw new ArgumentNullException("writer");
			if(value == null) throw new ArgumentNullException("value");
			// Int32 length, then the raw bytes. Unlike the nullable helpers, null is rejected
			// rather than flagged; an empty array writes just a zero length.
			writer.Write(value.Length);
			writer.Write(value);
		}

		/// <summary>
		/// Writes <paramref name="list"/> to <paramref name="writer"/> using the <paramref name="write"/> action to write each item.
		/// </summary>
		/// <typeparam name="T">The item type.</typeparam>
		/// <param name="writer">The writer.</param>
		/// <param name="list">The list.</param>
		/// <param name="write">The method used to write each item of the list.</param>
		public static void WriteList<T>(this BinaryWriter writer, IList<T> list, Action<T, BinaryWriter> write) {
			if(writer == null) throw new ArgumentNullException("writer");
			if(list == null) throw new ArgumentNullException("list");
			if(write == null) throw new ArgumentNullException("write");

			// The count precedes the items so ReadList can size its list and stop. write takes
			// (item, writer), the reverse of ReadList's delegate.
			writer.Write(list.Count);
			list.Each(item => write(item, writer));
		}
	}//class
}//namespace
