/*
 * Shared enumerations for diff results, expected value types, historical result retrieval, ignored
 * text-node kinds and sort order.
 */
using System.ComponentModel;

namespace GarbeNix.LegiTest.Core.Enums
{
    public enum DiffNodeType
    {
        Tag = 0,
        Text = 1,
        Attribute = 2,
        Node = 3,
    }

    public enum DiffType
    {
        Removed = 0,
        Added = 1,
        Changed = 2,
    }

    /// <summary>
    /// Each member's Description attribute holds the C# spelling of the type, such as int for Int
    /// or ulong for ULong. Code that reads the attribute gets that spelling rather than the member
    /// name.
    /// </summary>
    public enum ExpectedType
    {
        [Description("bool")]
        Bool = 0,
        [Description("byte")]
        Byte = 1,
        [Description("char")]
        Char = 2,
        [Description("DateTime")]
        DateTime = 3,
        [Description("decimal")]
        Decimal = 4,
        [Description("double")]
        Double = 5,
        [Description("float")]
        Float = 6,
        [Description("int")]
        Int = 7,
        [Description("long")]
        Long = 8,
        [Description("object")]
        Object = 9,
        [Description("sbyte")]
        SByte = 10,
        [Description("short")]
        Short = 11,
        [Description("string")]
        String = 12,
        [Description("uint")]
        UInt = 13,
        [Description("ulong")]
        ULong = 14,
        [Description("ushort")]
        UShort = 15,
    }

    /// <summary>
    /// RunBetween differs from the other two in selecting a range of runs instead of a single one.
    /// </summary>
    public enum HistoricalResultsMode
    {
        LastRun = 0,
        PreviousRun = 1,
        RunBetween = 2,
    }

    /// <summary>
    /// Explicit numbering keeps each member's integer value stable if members are reordered.
    /// </summary>
    public enum IgnoreTextNodeOption
    {
        XmlString = 0,
        XmlInteger = 1,
        XmlDouble = 2,
        XmlDateTime = 3,
    }

    public enum SortKind
    {
        Alphabetically = 0,
        Categorically = 1,
    }
}
