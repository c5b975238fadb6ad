/*
 * Converts an Irony log message into an editor parse error. The message text becomes the
 * description, and the Irony error level is mapped onto a parse error level. The message position
 * becomes a range that runs from that position to the end of its line in the given snapshot.
 */
using System;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Parsing;
using Irony;

namespace App.Validation
{
	internal class IronyParseError : IParseError
	{
		private readonly string _message;

		public IronyParseError(LogMessage message, ITextSnapshot snapshot)
		{
			if (message == null)
			{
				throw new ArgumentNullException("message");
			}

			if (snapshot == null)
			{
				throw new ArgumentNullException("snapshot");
			}

			_message = message.Message;

			switch (message.Level)
			{
				case ErrorLevel.Error:
					Level = ParseErrorLevel.Error;
					break;
				case ErrorLevel.Info:
					Level = ParseErrorLevel.Information;
					break;
				default:
					// All other values will be simulated as warnings
					Level = ParseErrorLevel.Warning;
					break;
			}

			// Positions outside the snapshot are clamped so GetReader never gets an out-of-range
			// offset. For example, -3 becomes 0, and 120 in a 100-character snapshot becomes 100.
			int startOffset = message.Location.Position;

			if (startOffset < 0)
			{
				startOffset = 0;
			}

			if (startOffset > snapshot.Length)
			{
				startOffset = snapshot.Length;
			}

			var reader = snapshot.GetReader(startOffset);
			reader.GoToCurrentSnapshotLineEnd();

			PositionRange = new TextPositionRange(snapshot.OffsetToPosition(startOffset), reader.Position);
		}

		public IClassificationType ClassificationType
		{
			get
			{
				return null;
			}
		}

		public string Description
		{
			get
			{
				return _message;
			}
		}

		public ParseErrorLevel Level { get; private set; }

		public TextPositionRange PositionRange { get; private set; }
	}
}
