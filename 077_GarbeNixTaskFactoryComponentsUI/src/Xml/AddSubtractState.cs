/*
 * Lists four ways to combine a start, maximum or minimum value with adding or subtracting an
 * increment.
 */
using System.Xml;
using System.Xml.Schema;
using System.Xml.XPath;
using System.Xml.Serialization;
using System.Runtime.CompilerServices;

namespace GarbeNix.TaskFactory.Components.UI.Xml
{
    internal enum AddSubtractState
    {
        StartPlusInc,
        StartMinusInc,
        MaxMinusInc,
        MinPlusInc
    }
}
