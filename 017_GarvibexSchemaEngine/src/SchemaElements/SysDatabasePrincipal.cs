/*
 * Serves as the base for database principals whose permissions are not stored on the entry.
 * Subclasses supply the name and principal id.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.SchemaElements.Concrete;


namespace Garvibex.SchemaEngine.SchemaElements
{
    public abstract class SysDatabasePrincipal : SysEntry
    {
        [XmlIgnore]
        public override IEnumerable<SysPermission> Permissions
        {
            // Each read asks the container again, passing this principal, so Container must be set
            // first and nothing is cached.
            get { return Container.GetPrincpalPermissions(this); }
        }

        public abstract string Name { get; set; }
        public abstract int PrincipalId { get; set; }
    }
}
