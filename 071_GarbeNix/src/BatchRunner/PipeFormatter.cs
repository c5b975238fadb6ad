/*
 * Formats rows as pipe-separated text through the shared delimited writer.
 */
namespace BatchRunner
{
  internal class PipeFormatter: DelimitedFormatter
  {
    public PipeFormatter()
    {
    }

    protected override char Delimiter
    {
      get {
        return '|';
      }
    }
  }
}
