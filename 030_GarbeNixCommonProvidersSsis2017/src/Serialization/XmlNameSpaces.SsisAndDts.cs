/*
 * Shared string constants for the SSIS and DTS XML namespace URIs.
 */
namespace GarbeNix.Common.Providers.Ssis2017.Serialization
{
  static class XmlNameSpaces
  {
    public const string Ssis = "www.microsoft.com/SqlServer/SSIS";
    public const string Dts = "www.microsoft.com/SqlServer/Dts";
  }
}
