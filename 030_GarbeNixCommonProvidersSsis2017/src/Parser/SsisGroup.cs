namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Represents a Grouping in a designer package for SSIS
    /// </summary>
    public class SsisGroup : SsisContainer
    {
        /// <summary>
        /// Initializes a new instance of the SsisGroup class
        /// </summary>
        /// <param name="owningList">The list of items that this group is apart of</param>
        /// <param name="name">The name of the group</param>
        /// <param name="id">The guid for this group</param>
        public SsisGroup(IList<SsisItem> owningList, string name, Guid id)
            : base(owningList, null, null)
        {
            // Name and Id are set after the base constructor, which left them empty because no
            // executable is passed in; a group has no icon.
            this.Name = name;
            this.Id = id;
        }
    }
}
