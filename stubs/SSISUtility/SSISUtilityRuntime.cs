// Stand-in for SSISUtility (SSIS helper library used by the Dimension Merge SCD code): custom properties kept on
// component metadata (typed load/create/save/remove; lists and other objects as XML), messages posted through
// the component's events, the data type families, enum display names, and small metadata helpers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace SSISUtility
{
    public static partial class CustomProperty
    {
        /// <summary>Kind of a property: Log marks a bookkeeping property that package expressions may not set.</summary>
        public enum CPEx { None, Log }

        private static IDTSCustomProperty100 Find(IDTSComponentMetaData100 metaData, string name)
        {
            foreach (IDTSCustomProperty100 property in metaData.CustomPropertyCollection)
                if (property.Name == name) return property;
            return null;
        }

        /// <summary>The stored value of a property as T; the default (and somethingNotFound set) when it is missing or unreadable.</summary>
        public static T Load<T>(IDTSComponentMetaData100 metaData, string name, T defaultValue, ref bool somethingNotFound)
        {
            IDTSCustomProperty100 property = Find(metaData, name);
            if (property == null || property.Value == null)
            {
                somethingNotFound = true;
                return defaultValue;
            }
            try
            {
                return (T)FromStored(property.Value, typeof(T), defaultValue);
            }
            catch (Exception)
            {
                somethingNotFound = true;
                return defaultValue;
            }
        }

        public static void Create(IDTSComponentMetaData100 metaData, string name, object value, string description)
        {
            Create(metaData, name, value, description, false, CPEx.None);
        }

        /// <summary>Adds the property unless it exists already (an existing value is kept).</summary>
        public static void Create(IDTSComponentMetaData100 metaData, string name, object value, string description, bool containsID, CPEx kind)
        {
            if (Find(metaData, name) != null) return;
            IDTSCustomProperty100 property = metaData.CustomPropertyCollection.New();
            property.Name = name;
            property.Description = description;
            property.ContainsID = containsID;
            property.ExpressionType = kind == CPEx.Log ? DTSCustomPropertyExpressionType.CPET_NONE : DTSCustomPropertyExpressionType.CPET_NOTIFY;
            property.Value = ToStored(value);
        }

        /// <summary>Sets the property's value, adding the property when it is missing.</summary>
        public static void Save(IDTSComponentMetaData100 metaData, string name, object value)
        {
            IDTSCustomProperty100 property = Find(metaData, name);
            if (property == null)
            {
                property = metaData.CustomPropertyCollection.New();
                property.Name = name;
            }
            property.Value = ToStored(value);
        }

        public static void Remove(IDTSComponentMetaData100 metaData, string name)
        {
            IDTSCustomProperty100 property = Find(metaData, name);
            if (property != null) metaData.CustomPropertyCollection.RemoveObjectByID(property.ID);
        }

        // Simple values are stored as they are; anything else as its XML.
        private static object ToStored(object value)
        {
            if (value == null || value is string || value.GetType().IsPrimitive || value is decimal || value is DateTime) return value;
            if (value is Enum) return Convert.ToInt32(value, CultureInfo.InvariantCulture);
            var serializer = new XmlSerializer(value.GetType());
            using (var writer = new StringWriter(CultureInfo.InvariantCulture))
            {
                serializer.Serialize(writer, value);
                return writer.ToString();
            }
        }

        private static object FromStored(object stored, Type type, object defaultValue)
        {
            if (type.IsInstanceOfType(stored) && (stored is string || stored.GetType().IsValueType)) return stored;
            if (type.IsEnum) return Enum.ToObject(type, Convert.ToInt32(stored, CultureInfo.InvariantCulture));
            if (type == typeof(string) || type.IsPrimitive || type == typeof(decimal) || type == typeof(DateTime))
                return Convert.ChangeType(stored, type, CultureInfo.InvariantCulture);
            string xml = stored as string;
            if (string.IsNullOrEmpty(xml)) return defaultValue;
            Type actual = defaultValue != null ? defaultValue.GetType() : type;
            object value;
            using (var reader = new StringReader(xml))
                value = new XmlSerializer(actual).Deserialize(reader);
            // A list keeps the settings of the default instance the caller made; only its items are read.
            IList target = defaultValue as IList;
            if (target != null && value is IList && !ReferenceEquals(target, value))
            {
                target.Clear();
                foreach (object item in (IList)value) target.Add(item);
                return target;
            }
            return value;
        }

        public static void SerializeProperty(XmlWriter writer, string name, bool value, bool defaultValue)
        {
            if (value == defaultValue) return;
            writer.WriteElementString(name, XmlConvert.ToString(value));
        }

        public static void SerializeProperty(XmlWriter writer, string name, decimal value, decimal defaultValue)
        {
            if (value == defaultValue) return;
            writer.WriteElementString(name, XmlConvert.ToString(value));
        }

        public static void SerializeProperty(XmlWriter writer, string name, DateTime value, DateTime defaultValue)
        {
            if (value == defaultValue) return;
            writer.WriteElementString(name, XmlConvert.ToString(value, XmlDateTimeSerializationMode.RoundtripKind));
        }

        public static bool DeserializeProperty(XmlReader reader, string name, bool defaultValue)
        {
            string text = ReadElementText(reader, name);
            return string.IsNullOrEmpty(text) ? defaultValue : XmlConvert.ToBoolean(text.Trim().ToLowerInvariant());
        }

        public static decimal DeserializeProperty(XmlReader reader, string name, decimal defaultValue)
        {
            string text = ReadElementText(reader, name);
            return string.IsNullOrEmpty(text) ? defaultValue : XmlConvert.ToDecimal(text);
        }

        public static DateTime DeserializeProperty(XmlReader reader, string name, DateTime defaultValue)
        {
            string text = ReadElementText(reader, name);
            return string.IsNullOrEmpty(text) ? defaultValue : XmlConvert.ToDateTime(text, XmlDateTimeSerializationMode.RoundtripKind);
        }
    }

    /// <summary>Posts a component's messages through its metadata events.</summary>
    public static class Messaging
    {
        public static void PostError(IDTSComponentMetaData100 metaData, string message)
        {
            bool cancel;
            metaData.FireError(0, metaData.Name, message, string.Empty, 0, out cancel);
        }

        public static void PostWarning(IDTSComponentMetaData100 metaData, string message) =>
            metaData.FireWarning(0, metaData.Name, message, string.Empty, 0);

        public static void PostInformation(IDTSComponentMetaData100 metaData, string message)
        {
            bool fireAgain = true;
            metaData.FireInformation(0, metaData.Name, message, string.Empty, 0, ref fireAgain);
        }

        public static void PostProgress(IDTSComponentMetaData100 metaData, int percentComplete, string format, params object[] args)
        {
            bool fireAgain = true;
            metaData.FireProgress(string.Format(CultureInfo.CurrentCulture, format, args), percentComplete, 0, 0, metaData.Name, ref fireAgain);
        }
    }

    /// <summary>The SSIS data types by the kind of value they hold.</summary>
    public static class DataTypeList
    {
        public static readonly List<DataType> BooleanValued = new List<DataType> { DataType.DT_BOOL };
        public static readonly List<DataType> IntegralValued = new List<DataType>
            { DataType.DT_I1, DataType.DT_I2, DataType.DT_I4, DataType.DT_I8, DataType.DT_UI1, DataType.DT_UI2, DataType.DT_UI4, DataType.DT_UI8 };
        public static readonly List<DataType> StringValued = new List<DataType> { DataType.DT_STR, DataType.DT_WSTR };
        public static readonly List<DataType> DateValued = new List<DataType>
            { DataType.DT_DATE, DataType.DT_DBDATE, DataType.DT_DBTIMESTAMP, DataType.DT_DBTIMESTAMP2, DataType.DT_DBTIMESTAMPOFFSET, DataType.DT_FILETIME };
    }

    public static class Hashing
    {
        public enum HashAlgorithm { None, MD5, SHA1, SHA256 }
    }

    /// <summary>Enum display names: the member (or type) name with underscores shown as spaces, or its Description.</summary>
    public static class EnumEx
    {
        public static string GetName(this Enum value)
        {
            string name = value.ToString();
            var field = value.GetType().GetField(name);
            var description = field == null ? null : (DescriptionAttribute)Attribute.GetCustomAttribute(field, typeof(DescriptionAttribute));
            return description != null ? description.Description : name.Replace('_', ' ');
        }

        public static string GetEnumName(this Type enumType) => enumType.Name.Replace('_', ' ');

        /// <summary>Parses a display name (or a member name) back to the enum value.</summary>
        public static object Parse(Type enumType, string text)
        {
            foreach (Enum value in Enum.GetValues(enumType))
                if (value.GetName() == text) return value;
            return Enum.Parse(enumType, text.Replace(' ', '_'), true);
        }
    }

    public static class SSISUtility
    {
        /// <summary>The column of the output with the given name; null when there is none (or no output).</summary>
        public static IDTSOutputColumn100 FindColumnByName(IDTSOutput100 output, string name)
        {
            if (output == null) return null;
            foreach (IDTSOutputColumn100 column in output.OutputColumnCollection)
                if (column.Name == name) return column;
            return null;
        }

        public static int GetNumberOfProcessorCores() => Environment.ProcessorCount;

        /// <summary>The text of a metadata error: the component, the description of the code and the message.</summary>
        public static string GetSSISErrorMessage(IDTSComponentMetaData100 metaData, COMException exception)
        {
            string description = null;
            try { description = metaData.GetErrorDescription(exception.ErrorCode); } catch (Exception) { }
            return metaData.Name + ": " + (string.IsNullOrEmpty(description) ? exception.Message : description + " (" + exception.Message + ")");
        }
    }
}
