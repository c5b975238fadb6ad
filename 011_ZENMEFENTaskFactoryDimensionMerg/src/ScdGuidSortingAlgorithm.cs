/*
 * Lists four GUID ordering choices, each labeled with display text through DescriptionAttribute.
 */
using System;
using System.ComponentModel;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    public enum ScdGuidSortingAlgorithm
    {
        /// <summary>
        /// As the first member, SqlGuid is the default value zero.
        /// </summary>
        [Description("SQL Server Order By")]
        SqlGuid,      
        [Description("Sort Transform")]
        SortTransform,
        [Description(".NET Guid")]
        DotNetGuid,
        [Description("String")]
        String
    }
}
