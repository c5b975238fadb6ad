/*
 * Holds a coverage report's id, name, user and tree-view flag, without calculated items.
 */
namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class CoverageReportModel
    {
        public long Id { get; set; }

        public string Name { get; set; }

        public string User { get; set; }

        public bool IsTreeView { get; set; }
    }
}
