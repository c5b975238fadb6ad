/*
 * A connector drawn as a list of path segments plus an end point, with an optional annotation. The
 * start point is derived from the last segment, and translation shifts the segments and the end
 * point together.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Providers.Ssis2012.Parser
{
    public class SsisPath : SsisTaskItem
    {
        #region Fields

        private string annotation;
        private IList<PathSegment> segments;

        #endregion

        #region Constructors

        public SsisPath(IList<SsisItem> owningList, object baseItem)
            : base(owningList, baseItem, null)
        {
            Segments = new List<PathSegment>();
        }

        #endregion

        #region Properties

        public string Annotation
        {
            get { return annotation; }
            set { annotation = value; }
        }

        public IList<PathSegment> Segments
        {
            get { return segments; }
            // The setter is private, so the list instance stays fixed while callers can still add
            // or remove segments.
            private set { segments = value; }
        }

        public PointF ConnectorEnd { get; set; }

        public PointF ConnectorStart
        {
            // ConnectorStart is computed, so Translate never needs to move it separately. An empty
            // path yields PointF.Empty.
            get { return Segments.Count == 0 ? PointF.Empty : Segments.Last().End; }
        }

        #endregion

        #region Methods

        #region Public Methods

        public override void Translate(float xDelta, float yDelta)
        {
            base.Translate(xDelta, yDelta);

            // Segments are shifted by the same deltas through the Each helper, keeping the derived
            // ConnectorStart in step with Position.
            Segments.Each(x => x.Translate(xDelta, yDelta));
            ConnectorEnd = new PointF(ConnectorEnd.X + xDelta, ConnectorEnd.Y + yDelta);
        }

        #endregion

        #endregion
    }
}
