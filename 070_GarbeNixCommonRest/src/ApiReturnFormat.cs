/*
 * Names the three response formats, numbered from one with no zero member.
 */
namespace GarbeNix.Common.Rest
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue")]
    public enum ApiReturnFormat
    {
        Json = 1,
        Xml = 2,
        String = 3
    }
}
