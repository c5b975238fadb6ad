using System.Collections.Generic;
using System.Threading;
using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs.Interfaces
{
    /// <summary>
    /// The dashboard's queries over the ReportServer database's execution log.
    /// </summary>
    public interface ISqlServerReportServer
    {
        IEnumerable<ReportUser> ListMostActiveUsers(int count, CancellationToken token);

        IEnumerable<ReportMetadata> ListMostFrequentReports(int count, CancellationToken token);

        IEnumerable<ReportMetadata> ListSlowestReports(int count, CancellationToken token);
    }
}
