// Stands in for the base of the RDL object model's classes (Microsoft.ReportingServices.RdlObjectModel) and for
// its reading of RDL XML: each class's properties are filled from the child elements (or the Name attribute) of
// the same name, in any namespace (so rd: designer elements are read too); lists from the children of a wrapper
// element; report items by their element name (Textbox, Tablix, Chart ...).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Xml;
using System.Xml.Linq;

namespace Microsoft.ReportingServices.RdlObjectModel
{
    /// <summary>Base of the classes read from RDL elements.</summary>
    public abstract class ReportObject
    {
        /// <summary>Fills this object from its RDL element.</summary>
        internal virtual void Load(XElement element)
        {
            RdlReader.Fill(this, element);
        }
    }

    /// <summary>Reads RDL elements into object model instances.</summary>
    internal static class RdlReader
    {
        private static readonly XNamespace Xsi = "http://www.w3.org/2001/XMLSchema-instance";

        /// <summary>Report item element names and the classes they load into.</summary>
        private static readonly Dictionary<string, Type> ReportItemTypes = new Dictionary<string, Type>
        {
            { "Textbox", typeof(Textbox) },
            { "Rectangle", typeof(Rectangle) },
            { "Tablix", typeof(Tablix) },
            { "Chart", typeof(Chart) },
            { "Subreport", typeof(Subreport) },
            { "Line", typeof(Line) },
            { "Map", typeof(Map) },
            { "GaugePanel", typeof(GaugePanel) },
            { "CustomReportItem", typeof(CustomReportItem) }
        };

        public static void Fill(object target, XElement element)
        {
            foreach (var property in target.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (property.GetSetMethod() == null || property.GetIndexParameters().Length > 0)
                {
                    continue;
                }

                if (property.Name == "Name" && element.Attribute("Name") != null)
                {
                    SetValue(target, property, Convert(element.Attribute("Name").Value, property.PropertyType));
                    continue;
                }

                var child = Child(element, property.Name);
                if (child != null)
                {
                    SetValue(target, property, Read(child, property.PropertyType));
                }
            }
        }

        public static XElement Child(XElement element, string localName)
        {
            return element.Elements().FirstOrDefault(e => e.Name.LocalName == localName);
        }

        /// <summary>The first child element that is a report item, as its class.</summary>
        public static ReportItem ReadReportItem(XElement parent)
        {
            foreach (var child in parent.Elements())
            {
                var item = ReadReportItemElement(child);
                if (item != null)
                {
                    return item;
                }
            }

            return null;
        }

        private static ReportItem ReadReportItemElement(XElement element)
        {
            Type type;
            if (!ReportItemTypes.TryGetValue(element.Name.LocalName, out type))
            {
                return null;
            }

            return (ReportItem)Read(element, type);
        }

        public static object Read(XElement element, Type type)
        {
            if ((string)element.Attribute(Xsi + "nil") == "true")
            {
                return null;
            }

            if (type == typeof(ReportItem))
            {
                return ReadReportItem(element);
            }

            if (type.IsGenericType && type.GetGenericTypeDefinition() == typeof(IList<>))
            {
                var itemType = type.GetGenericArguments()[0];
                var list = (System.Collections.IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(itemType));
                foreach (var child in element.Elements())
                {
                    var item = itemType == typeof(ReportItem) ? ReadReportItemElement(child) : Read(child, itemType);
                    // Elements that are no report item, and values that do not parse, are left out; an xsi:nil
                    // value stays as null in a list of nullable values.
                    if (item != null || (!itemType.IsValueType && itemType != typeof(ReportItem)) || Nullable.GetUnderlyingType(itemType) != null)
                    {
                        list.Add(item);
                    }
                }

                return list;
            }

            if (typeof(ReportObject).IsAssignableFrom(type))
            {
                var instance = (ReportObject)Activator.CreateInstance(type, true);
                instance.Load(element);
                return instance;
            }

            return Convert(element.Value, type);
        }

        /// <summary>Converts element text into a value of the given type; null where it does not parse.</summary>
        public static object Convert(string text, Type type)
        {
            var underlying = Nullable.GetUnderlyingType(type);
            if (underlying != null)
            {
                return Convert(text, underlying);
            }

            if (type == typeof(string))
            {
                return text;
            }

            text = text.Trim();
            try
            {
                if (type == typeof(bool))
                {
                    return XmlConvert.ToBoolean(text.ToLowerInvariant());
                }

                if (type == typeof(int))
                {
                    return int.Parse(text, NumberStyles.Integer, CultureInfo.InvariantCulture);
                }

                if (type == typeof(double))
                {
                    return double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture);
                }

                if (type == typeof(Guid))
                {
                    return new Guid(text);
                }

                if (type == typeof(DateTime))
                {
                    return DateTime.Parse(text, CultureInfo.InvariantCulture);
                }

                if (type.IsEnum)
                {
                    return Enum.Parse(type, text, true);
                }

                var parse = type.GetMethod("Parse", BindingFlags.Public | BindingFlags.Static, null, new[] { typeof(string) }, null);
                if (parse != null)
                {
                    return parse.Invoke(null, new object[] { text });
                }
            }
            catch (FormatException)
            {
            }
            catch (ArgumentException)
            {
            }
            catch (OverflowException)
            {
            }
            catch (TargetInvocationException)
            {
            }

            return null;
        }

        private static void SetValue(object target, PropertyInfo property, object value)
        {
            if (value != null)
            {
                property.SetValue(target, value, null);
            }
        }
    }
}
