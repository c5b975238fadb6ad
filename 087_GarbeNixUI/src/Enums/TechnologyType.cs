/*
 * Lists the technologies a feature can declare. Each member carries a Description from
 * System.ComponentModel, an Abbreviation and, on some, SearchAlias values. Unknown comes first, so
 * it is value 0, the enum's default, and carries only an Assumption note. A feature that never
 * sets a type therefore reads as Unknown.
 */
using System.ComponentModel;
using GarbeNix.Common.Metadata.Decoration;

namespace GarbeNix.UI.Enums
{
    /// <summary>
    /// Defines the various technologies that various products work with and use, and can be made for.
    /// </summary>
    public enum TechnologyType
    {
        /// <summary>
        /// The feature doesn't have a recognized technology type.
        /// </summary>
        [Assumption("Feature not setting this likely tells us that it's a bug. Using an unknown type does. " +
                    "User should be alerted; feature should be updated with a relevant and known technology type. <jdoe>")]
        Unknown,
        [Description("SISS")]
        [Abbreviation("SISS")]
        Ssis,
        [Description("SSAS")]
        [Abbreviation("SSAS")]
        Ssas,
        [Description("SQL")]
        [Abbreviation("SQL")]
        Sql,
        [Description("SSRS")]
        [Abbreviation("SSRS")]
        Ssrs,
        [Description("C#")]
        [Abbreviation("C#")]
        CSharp,
        [Description("Visual Basic")]
        [Abbreviation("VB")]
        VisualBasic,
        [Description("HTML")]
        [Abbreviation("HTML")]
        Html,
        /// <summary>
        /// SearchAlias is applied more than once here and on Mobile, so code that reads it must
        /// handle several values. "HTML" is both Html's description and one of Web's aliases, so a
        /// search for it can match two members.
        /// </summary>
        [Description("Web")]
        [Abbreviation("Web")]
        [SearchAlias("HTML")]
        [SearchAlias("XML")]
        Web,
        [Description("SysAdmin")]
        [Abbreviation("SysAdmin")]
        SystemAdministration,
        [Description("Phone Data")]
        [Abbreviation("Phone")]
        Phone,
        /// <summary>
        /// "Phone" is Phone's abbreviation and also one of Mobile's aliases, so it too can match
        /// two members.
        /// </summary>
        [Description("Mobile")]
        [Abbreviation("Mobile")]
        [SearchAlias("MDW")]
        [SearchAlias("BISMART")]
        [SearchAlias("Phone")]
        Mobile,
        [Description("Space")]
        [Abbreviation("Space")]
        [SearchAlias("DigitalDataArchive")]
        Space,
        [Description("Oracle")]
        [Abbreviation("Oracle")]
        Oracle,
        [Description("Informatica")]
        [Abbreviation("Informatica")]
        Informatica,
        [Description("Hive")]
        [Abbreviation("Hive")]
        Hive,
        [Description("Tableau")]
        [Abbreviation("Tableau")]
        Tableau,
        [Description("Azure")]
        [Abbreviation("Azure")]
        Azure
    }
}
