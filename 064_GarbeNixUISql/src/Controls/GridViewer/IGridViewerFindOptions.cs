/*
 * Declares the callback type that receives GridViewerFindOptions, and the two match kinds a find
 * can use, plain text or regular expression.
 */
using System;
using GarbeNix.Common.Attributes;

namespace GarbeNix.UI.Sql.Controls.GridViewer
{
    public delegate void GridViewerFindDelegate(GridViewerFindOptions findOptions);

    [Serializable]
    public enum GridViewerFindMatchType
    {
        /// <summary>
        /// The Noun attribute gives each match type a readable word; text and regular expression
        /// are the two here.
        /// </summary>
        [Noun("text")]
        Normal,
        [Noun("regular expression")]
        Regex
    }
}
