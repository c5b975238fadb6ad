/*
 * Contract for sending a UsageReport; SubmitUsageReport returns a bool.
 */
namespace GarbeNix.UI.Extensibility.Reporting
{
    public interface IReportSubmitter
    {
        bool SubmitUsageReport(UsageReport report);
    }
}
