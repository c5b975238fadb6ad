/*
 * Formats rows as comma-separated text through the shared delimited writer.
 */
namespace BatchRunner
{
  internal class CsvFormatter: DelimitedFormatter
  {
    public CsvFormatter()
    {
    }

    protected override char Delimiter
    {
      get {
        return ',';
      }
    }
  }
}
