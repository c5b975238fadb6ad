namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System.Collections.Generic;
    using System.Drawing;
    using System.Linq;

    using Microsoft.SqlServer.Dts.Runtime;

    using GarbeNix.Common.Helper;

    /// <summary>
    /// Represents an edge/path in an SSIS designer file
    /// </summary>
    public class SsisPath : SsisTaskItem
    {
        /// <summary>
        /// This function translates an SsisItem. This translation should never be negative, so only positive translations are permitted along with no translation in any direction.
        /// </summary>
        /// <param name="xDelta">The x-direction to translate, must be positive</param>
        /// <param name="yDelta">The y-direction to translate, must be positive</param>
        public override void Translate(float xDelta, float yDelta)
        {
            // Moves the start position, every segment and the end point by the same offset so the
            // path stays attached to the items it joins.
            base.Translate(xDelta, yDelta);
            this.Segments.Each(x => x.Translate(xDelta, yDelta));

            this.ConnectorEnd = new PointF(this.ConnectorEnd.X + xDelta, this.ConnectorEnd.Y + yDelta);
        }

        /// <summary>
        /// Initializes a new instance of the SsisPath class
        /// </summary>
        /// <param name="owningList">The list of items that owns this class</param>
        /// <param name="baseItem">The base item underneath this path</param>
        public SsisPath(IList<SsisItem> owningList, object baseItem)
            : base(owningList, baseItem, null)
        {
            // Passing a null application makes GetTaskIcon32X32 return null, so paths never carry
            // an icon.
            this.Segments = new List<PathSegment>();
        }

        /// <summary>
        /// Gets or sets the annotation of this path
        /// </summary>
        public string Annotation { get; set; }

        /// <summary>
        /// Gets the segments that this path goes through
        /// </summary>
        public IList<PathSegment> Segments { get; private set; }

        /// <summary>
        /// Gets or sets the end that this path terminates on
        /// </summary>
        public PointF ConnectorEnd { get; set; }

        /// <summary>
        /// Gets the end of the last segment of this path
        /// </summary>
        public PointF ConnectorStart
        {
            get
            {
                // Despite the name, this is the end of the last segment; a path with no segments
                // gives PointF.Empty.
                return this.Segments.Count == 0 ? PointF.Empty : this.Segments.Last().End;
            }
        }
    }
}
