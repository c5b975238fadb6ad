/*
 * A connector between items. It owns a segment list filled by the layout parser and an end point.
 * Moving it shifts the base position, every segment and ConnectorEnd by the same offset, so the
 * line stays attached.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.Common.Helper;

namespace SSIS2008Provider.Parser
{
    public class SsisPath : SsisTaskItem
    {
        private string _Annotation;
        private IList<PathSegment> _segments;
        /// <summary>
        /// No Application is passed on. The segments start empty so the layout parser can append to
        /// them.
        /// </summary>
        public SsisPath(IList<SsisItem> owningList, object baseItem) : base(owningList, baseItem, null)
        {
            Segments = new List<PathSegment>();
        }

        public override void Translate(float xDelta, float yDelta)
        {
            base.Translate(xDelta, yDelta);
            Segments.Each(segment => segment.Translate(xDelta, yDelta));
            ConnectorEnd = new PointF(ConnectorEnd.X + xDelta, ConnectorEnd.Y + yDelta);
        }

        public string Annotation
        {
            get { return _Annotation; }
            set { _Annotation = value; }
        }

        public IList<PathSegment> Segments
        {
            get { return _segments; }
            private set { _segments = value; }
        }

        /// <summary>
        /// The connecting point of last segment between the path and destination component
        /// </summary>
        public PointF ConnectorEnd { get; set; }

        /// <summary>
        /// The end point of the last segment
        /// </summary>
        public PointF ConnectorStart
        {
            get
            {
                // Returns the last segment's End point, or PointF.Empty when there are no
                // segments.
                return Segments.Count > 0 ? Segments.Last().End : PointF.Empty;
            }
        }
    }
}
