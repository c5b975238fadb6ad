/*
 * Adapts one Irony parser log message into the editor's IParseError. It copies the message text,
 * maps the severity, and turns the message's character offset into a text range.
 */
using ActiproSoftware.Text;
using ActiproSoftware.Text.Parsing;

using ParseErrorLevel = ActiproSoftware.Text.Parsing.ParseErrorLevel;

namespace ComparisonDocumentation
{
  internal class IronyParseError : IParseError
  {
    private string description;

    public IronyParseError(Irony.LogMessage message, ITextSnapshot snapshot)
    {
      Description = message.Message;

      // Only Error and Warning map directly; every other Irony level becomes Info.
      switch (message.Level)
      {
        case Irony.ErrorLevel.Error:
          Level = ParseErrorLevel.Error;
          break;
        case Irony.ErrorLevel.Warning:
          Level = ParseErrorLevel.Warning;
          break;
        default:
          Level = ParseErrorLevel.Info;
          break;
      }

      // The range starts at the message offset and ends at the end of that line in the snapshot,
      // because the message supplies only a start location. For example, a message at offset 10 on
      // a line that ends at offset 30 spans offsets 10 to 30.
      var reader = snapshot.GetReader(message.Location.Position);
      reader.GoToCurrentSnapshotLineEnd();
      PositionRange = new TextPositionRange(snapshot.OffsetToPosition(message.Location.Position), reader.Position);
    }

    #region IParseError Members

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
        return description;
      }
      private set
      {
        description = value;
      }
    }

    public ParseErrorLevel Level
    {
      get;
      private set;
    }

    public TextPositionRange PositionRange
    {
      get;
      private set;
    }

    #endregion
  }
}
