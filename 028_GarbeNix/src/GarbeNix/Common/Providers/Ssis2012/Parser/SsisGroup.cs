/*
 * A container built with no executable or application, identified only by a display name and Guid.
 */
namespace GarbeNix.Common.Providers.Ssis2012.Parser
{
    using System;
    using System.Collections.Generic;

    public class SsisGroup : SsisContainer
    {
        public SsisGroup(IList<SsisItem> owningList, string name, Guid id)
            : base(owningList, null, null)
        {
            this.Name = name;
            this.Id = id;
        }
    }
}
