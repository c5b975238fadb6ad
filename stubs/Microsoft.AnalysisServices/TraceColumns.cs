// Stands in for the AMO trace column list (Microsoft.AnalysisServices.TraceColumnCollection): the columns a
// trace event records, held in memory.
using System.Collections.ObjectModel;

namespace Microsoft.AnalysisServices
{
    public class TraceColumnCollection : Collection<TraceColumn>
    {
        public TraceColumnCollection(ModelComponent parent)
        {
            Parent = parent;
        }

        public ModelComponent Parent { get; }
    }
}
