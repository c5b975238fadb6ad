/*
 * Formats rows as space-separated text through the shared delimited writer.
 */
namespace BatchRunner
{
  internal class SpaceFormatter: DelimitedFormatter
  {
    public SpaceFormatter()
    {
    }

    protected override char Delimiter
    {
      get {
        return ' ';
      }
    }
  }
}
