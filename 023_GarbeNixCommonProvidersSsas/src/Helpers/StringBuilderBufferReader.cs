using System;
using System.Text;

namespace GarbeNix.Common.Helper
{
	/// <summary>
	/// Reads the characters of a <see cref="StringBuilder"/> forward, one at a time, from a start position; used by
	/// the calculated-measure extractors (023, 024, 025) to scan an MDX script.
	/// </summary>
	public class StringBuilderBufferReader
	{
		private readonly StringBuilder _source;
		private int _position;

		public StringBuilderBufferReader(StringBuilder source, int startPosition)
		{
			if (source == null)
			{
				throw new ArgumentNullException("source");
			}

			_source = source;
			_position = startPosition;
		}

		/// <summary>
		/// Gets whether every character has been read.
		/// </summary>
		public bool IsAtEnd
		{
			get { return _position >= _source.Length; }
		}

		/// <summary>
		/// Returns the next character and moves past it; '\0' at the end.
		/// </summary>
		public char Read()
		{
			return IsAtEnd ? '\0' : _source[_position++];
		}

		/// <summary>
		/// Returns the next character without moving; '\0' at the end.
		/// </summary>
		public char Peek()
		{
			return IsAtEnd ? '\0' : _source[_position];
		}
	}
}
