#region

using System;
using System.Xml.Linq;
using GarbeNix.Common.Collections.Generic;

#endregion

namespace GarbeNix.UI.Sql.Controls.GridViewer
{
    /// <summary>
    /// Options for performing a find
    /// </summary>
    [Serializable]
    public class GridViewerFindOptions
    {
        /// <summary>
        /// Find options constructor
        /// </summary>
        public GridViewerFindOptions()
        {
            // The two lambdas turn each entry into an "entry" element and read it back, so the
            // recent list can be written to and restored from XML.
            RecentFindList = new RecentList<string>( x => new XElement( "entry", x ),
                                                     x => x.Value );
        }

        /// <summary>
        /// Should case be matched?
        /// </summary>
        public bool MatchCase { get; set; }

        /// <summary>
        /// Text to be matched
        /// </summary>
        public string MatchText { get; set; }

        /// <summary>
        /// Type of match to perform
        /// </summary>
        public GridViewerFindMatchType MatchType { get; set; }

        /// <summary>
        /// List of recent finds
        /// </summary>
        public RecentList<string> RecentFindList { get; set; }

        /// <summary>
        /// Clones this object
        /// </summary>
        /// <returns></returns>
        public GridViewerFindOptions Clone()
        {
            // The clone is shallow, so it and the original share one RecentList, and a search
            // added through either shows in both.
            return (GridViewerFindOptions) MemberwiseClone();
        }
    }
}
