using System;

namespace GarbeNix.Common.Metadata.Decoration
{
    /// <summary>
    /// Short tag shown for an enum member (the full text is its Description).
    /// </summary>
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
    public sealed class AbbreviationAttribute : Attribute
    {
        public AbbreviationAttribute(string abbreviation)
        {
            this.Abbreviation = abbreviation;
        }

        public string Abbreviation { get; private set; }
    }

    /// <summary>
    /// Extra search term under which an enum member is found; a member may carry several.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = true)]
    public sealed class SearchAliasAttribute : Attribute
    {
        public SearchAliasAttribute(string alias)
        {
            this.Alias = alias;
        }

        public string Alias { get; private set; }
    }

    /// <summary>
    /// Records an assumption the code makes about the decorated member.
    /// </summary>
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class AssumptionAttribute : Attribute
    {
        public AssumptionAttribute(string assumption)
        {
            this.Assumption = assumption;
        }

        public string Assumption { get; private set; }
    }
}
