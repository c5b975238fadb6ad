/*
 * Formats rows as tab-separated text through the shared delimited writer.
 */
namespace BatchRunner
{
  internal class TabFormatter: DelimitedFormatter
  {
    public TabFormatter()
    {
    }

    protected override char Delimiter
    {
      get {
        return '\t';
      }
    }
  }
}
