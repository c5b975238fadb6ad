using System;
using System.Linq;
using System.Xml;
using Microsoft.SqlServer.Dts.Runtime;
using System.Reflection;

namespace GarbeNix.TaskFactory
{
    /// <summary>
    /// PropertyPersister for persisting and saving properties to and from Xml
    /// </summary>
    public static class PropertyPersister
    {
        #region Persistence

        /// <summary>
        /// Loads the task configuration using Xml
        /// </summary>
        /// <param name="node">The node to load the configuration values from</param>
        public static void LoadFromXML(object obj, XmlNode node, IDTSInfoEvents componentEvents)
        {

            // Null arguments fail up front, before any property is touched.
            if (obj == null)
            {
                throw new ArgumentNullException("obj", "obj cannot be null");
            }

            if (node == null)
            {
                throw new ArgumentNullException("node", "node cannot be null");
            }

            Type t = obj.GetType();
            string objName = t.Name;

            // For each property
            PropertyInfo[] properties = t.GetProperties();
            XmlAttribute attribute = null;
            object[] attributes = null;
            TaskPropertyAttribute tpa = null;
            string attributeName = null;
            foreach (PropertyInfo info in properties)
            {
                // The same attribute scan is used by SaveToXML and
                // PersistObjectToConnectionString, so a property is treated alike in all three
                // places.
                attributes = info.GetCustomAttributes(true);
                Boolean sensitive = false;
                for (int x = 0; x <= attributes.Length - 1; x++)
                {
                    // The type is matched by its full name. The loop must stop at the first match,
                    // because each pass overwrites the flag and a later attribute would reset it
                    // to false.
                    sensitive = attributes[x].GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute");
                    if (sensitive == true)
                        break;
                }

                foreach (Object customAttribute in attributes)
                {
                    // Only properties that carry TaskPropertyAttribute are loaded. All others keep
                    // their current values.
                    tpa = customAttribute as TaskPropertyAttribute;
                    if (tpa != null)
                    {
                        // PersistAs replaces the property name as the XML key. A null or empty
                        // PersistAs falls back to the property name.
                        if (!string.IsNullOrEmpty(tpa.PersistAs)) { attributeName = tpa.PersistAs; }
                        else { attributeName = info.Name; }
                        object value = null;
                        if (sensitive == true)
                        {
                            // An unprefixed XPath name only matches elements with no namespace.
                            // The second lookup is needed to find elements written by
                            // CreateSensitiveElement in the Dts namespace.
                            XmlNode sensitiveNode = node.SelectSingleNode(attributeName);
                            if (sensitiveNode == null)
                            {
                                XmlNamespaceManager mgr = new XmlNamespaceManager(node.OwnerDocument.NameTable);
                                mgr.AddNamespace("pw", "www.microsoft.com/SqlServer/Dts");
                                sensitiveNode = node.SelectSingleNode(string.Format("pw:{0}", attributeName), mgr);
                            }
                            if (sensitiveNode != null)
                            {
                                value = ConvertValue(info.PropertyType, sensitiveNode.InnerText);
                            }
                        }
                        else
                        {
                                // Non-sensitive values are read from attributes on the node
                                // itself, as SaveToXML writes them.
                                attribute = node.Attributes[attributeName];
                                if (attribute != null && attribute.Value != null)
                                {
                                    value = ConvertValue(info.PropertyType, attribute.Value);
                                }

                        }
                        // When the key is absent, value is still null, so the property is cleared
                        // rather than left unchanged. Value-type properties get their default.
                        info.SetValue(obj, value, null);

                        // Only the first TaskPropertyAttribute on a property is used.
                        break;

                    }
                }
            }
        }

        /// <summary>
        /// Save the Task Configuration to a node contained in a larger document
        /// </summary>
        /// <param name="obj">The object whose configuration is saved</param>
        /// <param name="doc">The document that is the owner of this node</param>
        public static XmlElement SaveToXML(object obj, XmlDocument doc)
        {
            // Check in params
            if (obj == null)
            {
                throw new ArgumentNullException("obj", "obj cannot be null");
            }
            if (doc == null)
            {
                throw new ArgumentNullException("doc", "doc cannot be null");
            }

            // The element is appended directly to doc, so doc must not already have a root
            // element, or XmlDocument throws InvalidOperationException.
            Type t = obj.GetType();
            string objName = t.Name;
            // The root element is named after the runtime type name, so loading does not depend on
            // it.
            XmlElement propertiesEl = doc.CreateElement(string.Empty, objName, string.Empty);

            // For each property (could be done with attributes in 2005 - but we want it to work with both 2005 and 2008)
            PropertyInfo[] properties = t.GetProperties();
            object data = null;


            object[] attributes = null;
            TaskPropertyAttribute tpa = null;

            string attributeName = null;

            foreach (PropertyInfo info in properties)
            {
                Type k = info.GetType();
                attributes = info.GetCustomAttributes(true);
                Boolean sensitive = false;
                for(int x = 0; x <= attributes.Length-1; x++)
                {
                    sensitive = attributes[x].GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute");
                    if (sensitive == true)
                        break;
                }
                
                foreach (Object customAttribute in attributes)
                {
                    tpa = customAttribute as TaskPropertyAttribute;
                    if (tpa != null)
                    {
                        if (!string.IsNullOrEmpty(tpa.PersistAs)) { attributeName = tpa.PersistAs; }
                        else { attributeName = info.Name; }
                        data = info.GetValue(obj, null);
                        // A null property is written as an empty string, so null and empty cannot
                        // be told apart when loading.
                        string datavalue = data != null ? data.ToString() : string.Empty;

                        // Plain values become attributes of the root element. Sensitive ones
                        // become child elements flagged with Sensitive="1".
                        if (sensitive == false)
                        {
                            XmlAttribute attribute = null;
                            attribute = doc.CreateAttribute(string.Empty, attributeName, string.Empty);
                            attribute.Value = datavalue;
                            propertiesEl.Attributes.Append(attribute);
                            break;
                        }
                        else
                            propertiesEl.AppendChild(CreateSensitiveElement(doc, attributeName, datavalue));

                        break;
                    }
                }
            }

            // Finally attach the whole thing to the document
            doc.AppendChild(propertiesEl);
            return propertiesEl;
        }

        /// <summary>
        /// Saves a sensitive setting into an xml element
        /// </summary>
        /// <param name="doc">The Xml Document</param>
        /// <param name="elementName">The element name</param>
        /// <param name="data">The data to save into this node (as a string)</param>
        /// <returns>The Xml Element</returns>
        public static XmlElement CreateSensitiveElement(XmlDocument doc, string elementName, string data)
        {
            // The element is created in the Dts namespace with no prefix, which is the namespace
            // LoadFromXML falls back to.
            XmlElement psonelement = doc.CreateNode(XmlNodeType.Element, elementName, "www.microsoft.com/SqlServer/Dts") as XmlElement;
            psonelement.InnerText = data;
            XmlAttribute attr = doc.CreateAttribute("Sensitive");
            attr.Value = "1";
            psonelement.Attributes.Append(attr);

            return psonelement;
        }

        /// <summary>
        /// Converts the Proeprty an Reflection Obj to a connection String
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public static object PersistObjectToConnectionString(object obj)
        {
            try
            {
            // A null obj throws inside the try, so it also ends up as the error text below.
            Type t = obj.GetType();
            string objName = t.Name;
            string connectionString = String.Empty;

            // For each property
            PropertyInfo[] properties = t.GetProperties();
            object propertyValue = null;
            object[] attributes = null;
            TaskPropertyAttribute tpa = null;
            string attributeName = null;

            foreach (PropertyInfo info in properties)
            {
                attributes = info.GetCustomAttributes(true);
                Boolean sensitive = false;
                for (int x = 0; x <= attributes.Length - 1; x++)
                {
                    sensitive = attributes[x].GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute");
                    if (sensitive == true)
                        break;
                }

                foreach (Object customAttribute in attributes)
                {
                    tpa = customAttribute as TaskPropertyAttribute;
                    if (tpa != null)
                    {
                        if (!string.IsNullOrEmpty(tpa.PersistAs)) { attributeName = tpa.PersistAs; }
                        else { attributeName = info.Name; }
                        propertyValue = info.GetValue(obj, null);

                        // Null and password-marked properties are left out entirely, so a reader
                        // gets its defaultValue for them.
                        if (propertyValue == null || sensitive) { break; }
                        if (propertyValue.GetType().IsEnum)
                        {
                            // Enums are written as their integer value. For example, a member with
                            // value 2 and PersistAs "M" gives "M=2;". Enum.Parse in ConvertValue
                            // accepts this numeric form.
                            propertyValue = Convert.ToInt32(propertyValue).ToString();
                        }
                        // Every pair ends with ';', which the readers use to find where a value
                        // stops, so a '%' or ';' inside a value is written as %25 or %3B and
                        // turned back by the readers.
                        connectionString = connectionString + attributeName + "=" + propertyValue.ToString().Replace("%", "%25").Replace(";", "%3B") + ";";

                        break;
                    }
                }
            }

            return connectionString;
            }
            catch (Exception ex)
            {
                // Failures are returned as text starting with "Error occurred:" instead of being
                // thrown.
                return "Error occurred: " + ex.ToString();
            }
        }

        public static string GetValueFromConnectionString(string connectionString, string parameter, string defaultValue)
        {

            parameter += "=";
            // Example: in "Server=x;Port=1;" the key "Port=" starts at 9, so the value starts at
            // 14 and ends at the ';' at 15, giving "1".
            int idx = FindKey(connectionString, parameter);
            if (idx != -1)
            {

                idx += parameter.Length;

                // The value ends at the next ';', or at the end of the string when none follows.
                int end = connectionString.IndexOf(";", idx);
                if (end == -1) end = connectionString.Length;
                return connectionString.Substring(idx, end - idx).Replace("%3B", ";").Replace("%25", "%");
            }

            return defaultValue;
        }

        public static T GetValueFromConnectionString<T>(string connectionString, string parameter, T defaultValue)
        {

            parameter += "=";
            int idx = FindKey(connectionString, parameter);

            if (idx != -1)
            {
                idx += parameter.Length;

                int end = connectionString.IndexOf(";", idx);
                if (end == -1) end = connectionString.Length;

                // Convert.ChangeType parses with the current culture.
                return (T)Convert.ChangeType(connectionString.Substring(idx, end - idx).Replace("%3B", ";").Replace("%25", "%"), typeof(T));
            }

            return defaultValue;
        }

        private static int FindKey(string connectionString, string parameter)
        {
            if (connectionString.StartsWith(parameter, StringComparison.Ordinal)) return 0;
            int idx = connectionString.IndexOf(";" + parameter, StringComparison.Ordinal);
            return idx == -1 ? -1 : idx + 1;
        }

        #endregion

        /// <summary>
        /// Converts the value to the correct object.
        /// </summary>
        /// <param name="type">The type Data that we wish to convert to</param>
        /// <param name="value">The String Value of the type</param>
        /// <returns></returns>
        public static object ConvertValue(Type type, object value)
        {
            // Only the listed types are parsed. Any other type, including string, gets the value
            // back unchanged.
            if (type == typeof(short)) return Convert.ToInt16(value);
            if (type == typeof(int)) return Convert.ToInt32(value);
            if (type == typeof(long)) return Convert.ToInt64(value);
            if (type == typeof(float)) return Convert.ToSingle(value);
            if (type == typeof(double)) return Convert.ToDouble(value);
            // bool.ToString writes "True" or "False", which Convert.ToBoolean reads back.
            if (type == typeof(bool)) return Convert.ToBoolean(value);
            if (type == typeof(byte)) return Convert.ToByte(value);
            if (type == typeof(Guid)) return new Guid(value.ToString());
            // Enum.Parse is case-sensitive and accepts either a member name or its numeric value.
            if (type.IsEnum) return Enum.Parse(type, value.ToString());
            // Both saving through ToString and this parse use the current culture. A date only
            // round-trips when both sides run under the same culture.
            if (type == typeof(DateTime)) return Convert.ToDateTime(value);

            return value;
        }
    }
}
