namespace App
{
    using System;
    using System.Xml.Linq;
    using GarbeNix.CarbonFramework;

    /// <summary>
    /// Gives the converter that reads an XML element of a task's object data or of the design-time
    /// properties into an object; elements of every XML namespace are read by the generic
    /// XElementConverter.
    /// </summary>
    internal static class ConverterRegistry
    {
        public static Func<XElement, ICarbonObject> GetConverter(string xmlNamespace)
        {
            return XElementConverter.Convert;
        }
    }
}
