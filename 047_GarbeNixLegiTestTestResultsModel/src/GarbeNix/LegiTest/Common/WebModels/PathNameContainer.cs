/*
 * Two plain data holders: a name paired with a path, and a set of such pairs grouped under one
 * coverage report id.
 */
using System.Collections.Generic;

namespace GarbeNix.LegiTest.Common.WebModels
{
    public class PathNameContainer
    {
        public string Name
        {
            get;
            set;
        }

        public string Path
        {
            get;
            set;
        }
    }

    public class PathNamesContainer
    {
        public long CoverageReportId
        {
            get;
            set;
        }

        /// <summary>
        /// No constructor sets this, so it stays null until a caller assigns a sequence.
        /// </summary>
        public IEnumerable<PathNameContainer> PathNameContainers
        {
            get;
            set;
        }
    }
}
