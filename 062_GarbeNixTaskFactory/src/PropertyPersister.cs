using System;
using System.Linq;
using System.Data;
using System.Xml;
using System.Xml.Serialization;

using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime;



namespace GarbeNix.TaskFactory
{
	/// <summary>
	/// This attribute should be placed on properties of a task object that should be persisted by the designer object.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public class TaskPropertyAttribute : Attribute
	{
		public TaskPropertyAttribute()
			: base()
		{
		}

		/// <summary>
		/// If this property is blank we just persist using the name of the property
		/// </summary>
		public string PersistAs { get; set; }
	}

	/// <summary>
	/// This class has some helpful methods that will be used by both the task and the designer object.
	/// </summary>
	public static class PropertyPersister
	{
		/// <summary>
		/// Create
		/// </summary>
		/// <param name="obj"></param>
		/// <param name="doc"></param>
		/// <returns></returns>
		public static XmlElement SaveToXML(object obj, XmlDocument doc)
		{
			// Writes one element named after the runtime type of obj. Each property marked with
			// TaskPropertyAttribute becomes an attribute, except password properties, which become
			// child elements flagged Sensitive. A null value is written as an empty string.
			if (obj == null) throw new System.ArgumentNullException("obj", "obj cannot be null");
			if (doc == null) throw new System.ArgumentNullException("doc", "doc cannot be null");

			Type type = obj.GetType();
			string elementName = type.Name;
			XmlElement elem = doc.CreateElement(String.Empty, elementName, String.Empty);

			//loop through properties with TaskAttribute and save values to the XML element
			System.Reflection.PropertyInfo[] props = type.GetProperties();
			foreach (System.Reflection.PropertyInfo pi in props)
			{
				Type pType = pi.GetType();

				object[] attrs = pi.GetCustomAttributes(true);

				//check if it has a password attribute
				bool isPassword = false;
				// A property counts as a password only when it carries
				// PasswordPropertyTextAttribute, matched here by its full type name.
				for (int attIndex = 0; attIndex <= attrs.Length - 1; attIndex++)
				{
					isPassword = attrs[attIndex].GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute");
					if (isPassword)
					{
						break;
					}
				}
                object setValue = null;
				foreach (object attr in attrs)
				{
					// Only the first TaskPropertyAttribute on a property is used; both branches
					// below break after handling it.
					TaskPropertyAttribute tpa = attr as TaskPropertyAttribute;
					if (tpa != null)
					{
						string persistAs;
						if (!String.IsNullOrEmpty(tpa.PersistAs))
						{
							persistAs = tpa.PersistAs;
						}
						else
						{
							persistAs = pi.Name;
						}

						setValue = pi.GetValue(obj, null);
						string strValue = (setValue != null) ? 
                            setValue.ToString() :
                            string.Empty;
						if (!isPassword)
						{
							XmlAttribute xmlAttr = null;
							xmlAttr = doc.CreateAttribute(String.Empty, persistAs, String.Empty);
							xmlAttr.Value = strValue;
							XmlAttribute a = elem.Attributes.Append(xmlAttr);
							break;
						}
                        // Reached only for password properties: the value goes into element text
                        // rather than an attribute.
                        XmlNode node = elem.AppendChild(CreateSensitiveElement(doc, persistAs, strValue));
                        break;
					}
				}
			}

			// The element becomes the document root, so doc must not already have one; XmlDocument
			// rejects a second root element.
			doc.AppendChild(elem);
			return elem;
		}

		/// <summary>
		/// This is for the password or other sensitive information
		/// Because the assumption is that this value cannot be changed at execution time 
		/// 
		/// White space in these elements: This type of element is present in the connection manager, 
		/// but will not be present at runtime in other task elements, 
		/// therefore the inner text is preserved and whitespace is not removed upon load.
		/// http://technet.microsoft.com/en-us/library/ms140259%28v=sql.105%29.aspx
		/// </summary>
		/// <param name="doc"></param>
		/// <param name="elementName"></param>
		/// <param name="data"></param>
		/// <returns></returns>
		public static XmlElement CreateSensitiveElement(XmlDocument doc, string elementName, string data)
		{
            // Must use the DTS namespace, this will preserve whitespace when saved.
            XmlElement node = doc.CreateNode(XmlNodeType.Element, elementName, "www.microsoft.com/SqlServer/Dts") as XmlElement;
			// The element sits in the DTS namespace and carries Sensitive="1". LoadFromXML falls
			// back to this namespace when the unqualified name lookup finds nothing.
			node.InnerText = data;

			XmlAttribute attr = doc.CreateAttribute("Sensitive");
			attr.Value = "1";

			node.Attributes.Append(attr);
			return node;
		}

		/// <summary>
		/// Load property values from an XML node.
		/// </summary>
		/// <param name="obj"></param>
		/// <param name="node"></param>
		/// <param name="componentEvents"></param>
		/// <returns></returns>
		public static void LoadFromXML(object obj, XmlNode node, IDTSInfoEvents componentEvents)
		{
			// The XML layout must match SaveToXML: plain properties are read from attributes of
			// node, and password properties from child elements. Every property with
			// TaskPropertyAttribute is assigned, so a missing attribute or element sets it to
			// null, or to the type's default for value types.
			if (obj == null) throw new System.ArgumentNullException("obj", "obj cannot be null");
			if (node == null) throw new System.ArgumentNullException("node", "node cannot be null");

			Type objType = obj.GetType();

			// Get the object's properties 
            System.Reflection.PropertyInfo[] props = objType.GetProperties();
            XmlAttribute currentAttribute = null;
            object[] attributes = null;
            TaskPropertyAttribute currTaskPropertyAttr = null;
            string attributeName = null;
            foreach (System.Reflection.PropertyInfo propertyInfo in props)
            {
                // Get any attributes
                attributes = propertyInfo.GetCustomAttributes(true);

                bool isPassword = false;
                for (int attIndex = 0; attIndex <= attributes.Length - 1; attIndex++)
                {
                    isPassword = attributes[attIndex].GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute");
                    if (isPassword)
                    {
                        break;
                    }
                }
                // Compare the name of the property to the names of the elements
                foreach (object attribute in attributes)
                {
                    currTaskPropertyAttr = attribute as TaskPropertyAttribute;
                    if (currTaskPropertyAttr != null)
                    {
                        if (!String.IsNullOrEmpty(currTaskPropertyAttr.PersistAs))
                        {
                            attributeName = currTaskPropertyAttr.PersistAs;
                        }
                        else
                        {
                            attributeName = propertyInfo.Name;
                        }
                        object value = null;

                        if (isPassword)
						{
                            // This lookup ignores namespaces, so it only matches an element
                            // written without one.
                            XmlNode sensitiveNode = node.SelectSingleNode(attributeName);

							// Known problem in VS2005 where the selectsinglenode queries are not going to
							// find the value of the elements including the namespace in the value. This
							// requires a work around that namespace to get the match for the select.
							// see http://forums.microsoft.com/msdn/showpost.aspx?postid=1690484&siteid=1
							//http://msdn.microsoft.com/en-us/library/ms345103(v=SQL.90).aspx
							if (sensitiveNode == null)
							{
								// Try to find the name using the xpath of the name and the xml namespace?
								// Unfortunately,  I cannot just switch the XML namespace to prepend all the elements
								// because the node info not loaded here yet.
								XmlNamespaceManager nsmgr = new XmlNamespaceManager(node.OwnerDocument.NameTable);
								nsmgr.AddNamespace("pw", "www.microsoft.com/SqlServer/Dts");
								sensitiveNode = node.SelectSingleNode(String.Format("pw:{0}", attributeName), nsmgr);
							}

							if (sensitiveNode != null)
							{
								// Inner text is taken as is, whitespace included.
								value = ConvertValue(propertyInfo.PropertyType, sensitiveNode.InnerText);
							}
						}
						else
						{
							currentAttribute = node.Attributes[attributeName];
							if (currentAttribute != null)
							{
								if (currentAttribute.Value != null)
								{
									value = ConvertValue(propertyInfo.PropertyType, currentAttribute.Value);
								}
							}
						}
						propertyInfo.SetValue(obj, value, null);
						break;
					}
				}
			}
		}

        /// <summary>
        /// Creates a connection string from public properties in a class using a TaskAttribute
        /// </summary>
        /// <param name="obj">Class instance to create a connection string from</param>
        /// <returns>A string containing the connection string built from parameters.</returns>
        public static object PersistObjectToConnectionString(object obj)
        {
            // Builds "Key=value;" pairs in the order GetProperties returns them, for example
            // "A=1;B=x;". On any exception the return value is the text "Error occurred: "
            // followed by the exception, not a connection string.
            try
            {
                Type type = obj.GetType();
                string className = type.Name;
                string connectionString = string.Empty;

                // Get the object's properties 
                System.Reflection.PropertyInfo[] props = type.GetProperties();
                
                object currValue = null;
                object[] attributes = null;
                TaskPropertyAttribute currTaskPropertyAttr = null;
                string attributeName = null;

                foreach (System.Reflection.PropertyInfo propertyInfo in props)
                {
                    // Get any attributes
                    attributes = propertyInfo.GetCustomAttributes(true);
                    bool isPassword = attributes.Any(a => a.GetType().ToString().Equals("System.ComponentModel.PasswordPropertyTextAttribute"));

                    // Compare the name of the property to the names of the elements
                    foreach (object attribute in attributes)
                    {
                        currTaskPropertyAttr = attribute as TaskPropertyAttribute;
                        if (currTaskPropertyAttr != null)
                        {
                            if (!String.IsNullOrEmpty(currTaskPropertyAttr.PersistAs))
                            {
                                attributeName = currTaskPropertyAttr.PersistAs;
                            }
                            else
                            {
                                attributeName = propertyInfo.Name;
                            }
                            currValue = propertyInfo.GetValue(obj, null);
                            // Null and password properties are left out entirely, so a later read
                            // falls back to its default for that key.
                            if (currValue == null || isPassword)
                            {
                                break;
                            }
                            // Check for enum values on this property.
                            if (currValue.GetType().IsEnum)
                            {
                                // Enums are written as their integer value. ConvertValue reads
                                // them back through Enum.Parse, which accepts the numeric form.
                                currValue = Convert.ToInt32(currValue).ToString();
                            }
                            // A '%' or ';' inside a value is written as %25 or %3B, so the
                            // ';' that ends each pair stays the only one; the readers turn
                            // them back.
                            connectionString += attributeName + "=" + currValue.ToString().Replace("%", "%25").Replace(";", "%3B") + ";";
                            break;
                        }
                    }
                }
                return connectionString;
            }
            catch (Exception ex)
            {
                return "Error occurred: " + ex.ToString();
            }
        }
        
        /// <summary>
        /// Find the value of a parameter in a string.
        /// </summary>
        /// <param name="connectionString"></param>
        /// <param name="parameter"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static string GetValueFromConnectionString(string connectionString, string parameter, string defaultValue)
        {
            // Get the end character for the parameter
            parameter += "=";
            // For "A=1;B=2" and parameter "B", the value runs from just after "B=" to the next
            // ';', giving "2". When no ';' follows, the rest of the string is returned.
            int startOfParameter = connectionString.IndexOf(parameter);
            while (startOfParameter > 0 && connectionString[startOfParameter - 1] != ';')
                startOfParameter = connectionString.IndexOf(parameter, startOfParameter + 1);

            if (startOfParameter != -1)
            {
                startOfParameter += parameter.Length;
                int endParameter = connectionString.IndexOf(";", startOfParameter);
                if (endParameter == -1)
                {
                    endParameter = connectionString.Length;
                }
                return connectionString.Substring(startOfParameter, (endParameter - startOfParameter)).Replace("%3B", ";").Replace("%25", "%");
            }
            else
            {
                return defaultValue;
            }
        }
        
        public static T GetValueFromConnectionString<T>(string connectionString, string parameter, T defaultValue)
        {
            parameter += "=";
            int startOfParameter = connectionString.IndexOf(parameter);
            while (startOfParameter > 0 && connectionString[startOfParameter - 1] != ';')
                startOfParameter = connectionString.IndexOf(parameter, startOfParameter + 1);

            if (startOfParameter != -1)
            {
                startOfParameter += parameter.Length;
                int endParameter = connectionString.IndexOf(";", startOfParameter);
                if (endParameter == -1)
                {
                    endParameter = connectionString.Length;
                }
                // Convert.ChangeType throws when the text does not fit T. defaultValue is used
                // only when the parameter is absent.
                return (T)Convert.ChangeType(connectionString.Substring(startOfParameter, (endParameter - startOfParameter)).Replace("%3B", ";").Replace("%25", "%"), typeof(T));
            }
            else
            {
                return defaultValue;
            }
        }

        public static object ConvertValue(System.Type type, object value)
        {
            if (type == typeof(Int16)) return Convert.ToInt16(value);
            if (type == typeof(Int32)) return Convert.ToInt32(value);
            if (type == typeof(Int64)) return Convert.ToInt64(value);
            if (type == typeof(float)) return Convert.ToSingle(value);
            if (type == typeof(double)) return Convert.ToDouble(value);
            if (type == typeof(bool)) return Convert.ToBoolean(value);
            if (type == typeof(byte)) return Convert.ToByte(value);
            if (type == typeof(Guid)) return new Guid(value.ToString());
            if (type.IsEnum) return Enum.Parse(type, value.ToString());
            if (type == typeof(System.DateTime)) return Convert.ToDateTime(value);

            return value;
        }
    }


	public class UnexpectedColumnTypeException : Exception
	{
		public UnexpectedColumnTypeException(string message) : base(message) { }
	}
}
