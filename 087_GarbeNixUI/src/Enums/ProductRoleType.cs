using System.ComponentModel;
using GarbeNix.Common.Metadata.Decoration;

namespace GarbeNix.UI.Enums
{
    /// <summary>
    /// Defines the various product roles that various products are made for and can be made for.
    /// </summary>
    public enum ProductRoleType
    {
        /// <summary>
        /// The feature doesn't have a recognized product role type.
        /// </summary>
        [Assumption("Feature not setting this likely tells us that it's a bug. Using an unknown type does. " +
                    "User should be alerted; feature should be updated with a relevant and known product role type. <jdoe>")]
        Unknown,
        /// <summary>
        /// Description is the display text, Abbreviation the short tag, and SearchAlias adds extra
        /// search terms. A member may carry several aliases.
        /// </summary>
        [Description("BI Analyst")]
        [Abbreviation("BIA")]
        [SearchAlias("DIA")]
        BIAnalyst,
        [Description("DBA")]
        [Abbreviation("DBA")]
        Dba,
        [Description("ETL Developer")]
        [Abbreviation("ETL")]
        EtlDeveloper,
        [Description("System Administrator")]
        [Abbreviation("SYS")]
        SystemAdministrator
    }
}
