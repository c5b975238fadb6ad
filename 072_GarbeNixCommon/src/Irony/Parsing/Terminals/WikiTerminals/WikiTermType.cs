/*
 * Two enums: one sorts wiki terminals into kinds such as text, heading, list or table, and the
 * other names kinds of wiki block content.
 */
using System.Collections.Generic;
using GarbeNix.Common.Irony.Parsing.Terminals;
using GarbeNix.Common.Irony.Parsing;

namespace GarbeNix.Common.Irony.Parsing.Terminals.WikiTerminals
{
    public enum WikiTermType
    {
        Text,
        Element,
        Format,
        Heading,
        List,
        Block,
        Table,

    }

    public enum WikiBlockType
    {
        EscapedText,
        CodeBlock,
        Anchor,
        LinkToAnchor,
        Url,
        FileLink,
        Image
    }
}
