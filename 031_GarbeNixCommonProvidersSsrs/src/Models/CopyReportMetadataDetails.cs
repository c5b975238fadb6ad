namespace GarbeNix.Common.Providers.Ssrs.Models
{
    /// <summary>
    /// The details of a copy that a web service result carries along (WebServiceResultEventArgs) so that they
    /// need not be fetched again.
    /// </summary>
    public class CopyReportMetadataDetails
    {
    }
}
