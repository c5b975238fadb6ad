namespace Garvibex.SchemaEngine.Container {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Reflection;
    using System.Xml;
    using System.Xml.Serialization;

    /// <summary>
    /// Readers for the entry, sub entry and enum types whose generated read methods the rest of
    /// this class calls but does not hold. They read the same XML that the writer methods
    /// write: one child element per serialized property (matched by name, ignoring case),
    /// arrays as a wrapper element holding one element per item, enums as their names and the
    /// concrete class of a base-typed slot from xsi:type.
    /// </summary>
    public partial class XmlSerializationReaderSchemaContainerData {

		private global::Garvibex.SchemaEngine.SchemaElements.SysDatabasePrincipal Read6_SysDatabasePrincipal(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.SysDatabasePrincipal)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.SysDatabasePrincipal), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseRole Read7_SysDatabaseRole(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseRole)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseRole), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysApplicationRole Read8_SysApplicationRole(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysApplicationRole)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysApplicationRole), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseScopedCredential Read10_SysDatabaseScopedCredential(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseScopedCredential)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseScopedCredential), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTable Read10_SysTable(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTable)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTable), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue Read16_SysColumnEncryptionKeyValue(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.SysAssemblyProgrammableObject Read34_SysAssemblyProgrammableObject(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.SysAssemblyProgrammableObject)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.SysAssemblyProgrammableObject), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure Read36_SysReplicationFilterProcedure(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysView Read37_SysView(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysView)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysView), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAggregateFunction Read38_SysAggregateFunction(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAggregateFunction)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAggregateFunction), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction Read39_SysScalarFunction(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysScalarFunction), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn Read41_Item(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunctionOrderColumn), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction Read42_SysAssemblyTableFunction(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyTableFunction), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction Read43_SysInlineTableFunction(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysInlineTableFunction), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent Read55_SysDDLTriggerEvent(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent), isNullable);
		}

		private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType Read57_DatabasePrincipalType(string s)
		{
			return (global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType)ParseEnumText(typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType), s);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseUser Read58_SysDatabaseUser(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseUser)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseUser), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceQueue Read63_SysServiceQueue(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceQueue)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceQueue), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn Read64_SysStatisticsColumn(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn), isNullable);
		}

		private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DataCompression Read66_DataCompression(string s)
		{
			return (global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DataCompression)ParseEnumText(typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DataCompression), s);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn Read67_SysIndexColumn(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn), isNullable);
		}

		private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.AssemblyPermissionSet Read69_AssemblyPermissionSet(string s)
		{
			return (global::Garvibex.SchemaEngine.Enumerations.SchemaElements.AssemblyPermissionSet)ParseEnumText(typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.AssemblyPermissionSet), s);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference Read70_SysAssemblyReference(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference), isNullable);
		}

		private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PlanGuideScopeType Read76_PlanGuideScopeType(string s)
		{
			return (global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PlanGuideScopeType)ParseEnumText(typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PlanGuideScopeType), s);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide Read77_SysPlanGuide(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPlanGuide), isNullable);
		}

		private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePermissionState Read78_DatabasePermissionState(string s)
		{
			return (global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePermissionState)ParseEnumText(typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePermissionState), s);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType Read80_SysAssemblyType(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyType), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue Read81_Item(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction Read82_SysPartitionFunction(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunction), isNullable);
		}

		private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType Read83_DataSpaceType(string s)
		{
			return (global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType)ParseEnumText(typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType), s);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination Read84_SysPartitionSchemeDestination(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme Read85_SysPartitionScheme(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionScheme), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog Read86_SysFullTextCatalog(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextCatalog), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabase Read87_SysDatabase(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabase)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabase), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord Read88_SysFullTextStopWord(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList Read89_SysFullTextStopList(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopList), isNullable);
		}

		private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType Read90_PrivateKeyEncryptionType(string s)
		{
			return (global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType)ParseEnumText(typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType), s);
		}

		private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.AsymmetricKeyAlgorithm Read91_AsymmetricKeyAlgorithm(string s)
		{
			return (global::Garvibex.SchemaEngine.Enumerations.SchemaElements.AsymmetricKeyAlgorithm)ParseEnumText(typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.AsymmetricKeyAlgorithm), s);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey Read92_SysAsymmetricKey(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAsymmetricKey), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate Read93_SysCertificate(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysCertificate), isNullable);
		}

		private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm Read94_SymmetricKeyAlgorithm(string s)
		{
			return (global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm)ParseEnumText(typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm), s);
		}

		private global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationClass Read96_EventNotificationClass(string s)
		{
			return (global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationClass)ParseEnumText(typeof(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationClass), s);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate Read143_SysSecurityPredicate(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPolicy Read144_SysSecurityPolicy(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPolicy)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPolicy), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteDatabase Read145_SysRemoteDatabase(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteDatabase)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteDatabase), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey Read147_SysColumnMasterKey(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnMasterKey), isNullable);
		}

		private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey Read148_SysColumnEncryptionKey(bool isNullable, bool checkType)
		{
			return (global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey)ReadObjectByMembers(typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKey), isNullable);
		}

        private static Dictionary<string, Type> _typesByXmlName;

        /// <summary>
        /// The entry and sub entry classes of this assembly by class name, any case.
        /// </summary>
        private static Type FindTypeByXmlName(string name) {
            if (_typesByXmlName == null) {
                var types = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);
                foreach (Type type in typeof(XmlSerializationReaderSchemaContainerData).Assembly.GetTypes()) {
                    if (!type.IsAbstract && (typeof(Garvibex.SchemaEngine.SchemaElements.SysEntry).IsAssignableFrom(type) || typeof(Garvibex.SchemaEngine.SchemaElements.SysSubEntry).IsAssignableFrom(type)) && !types.ContainsKey(type.Name)) {
                        types.Add(type.Name, type);
                    }
                }
                _typesByXmlName = types;
            }
            Type result;
            return name != null && _typesByXmlName.TryGetValue(name, out result) ? result : null;
        }

        /// <summary>
        /// Reads the element at the reader into a new object of the declared type, or of the
        /// class its xsi:type names when that class derives from the declared type.
        /// </summary>
        private object ReadObjectByMembers(Type declaredType, bool isNullable) {
            XmlQualifiedName xsiType = GetXsiType();
            if (isNullable && ReadNull()) {
                return null;
            }
            Type type = declaredType;
            if (xsiType != null) {
                Type named = FindTypeByXmlName(xsiType.Name);
                if (named != null && declaredType.IsAssignableFrom(named)) {
                    type = named;
                }
            }
            if (type.IsAbstract) {
                throw CreateUnknownTypeException(xsiType ?? new XmlQualifiedName(type.Name));
            }
            object o = Activator.CreateInstance(type, true);

            while (Reader.MoveToNextAttribute()) {
                if (!IsXmlnsAttribute(Reader.Name)) {
                    UnknownNode(o);
                }
            }
            Reader.MoveToElement();
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return o;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            while (Reader.NodeType != XmlNodeType.EndElement && Reader.NodeType != XmlNodeType.None) {
                if (Reader.NodeType == XmlNodeType.Element) {
                    PropertyInfo property = FindSerializedProperty(type, Reader.LocalName);
                    if (property == null) {
                        UnknownNode(o);
                    }
                    else {
                        ReadPropertyValue(o, property);
                    }
                }
                else {
                    UnknownNode(o);
                }
                Reader.MoveToContent();
            }
            ReadEndElement();
            return o;
        }

        /// <summary>
        /// The property that an element name stands for: the most derived public property of
        /// that name (exact case first), which is not XmlIgnore'd.
        /// </summary>
        private static PropertyInfo FindSerializedProperty(Type type, string elementName) {
            PropertyInfo best = null;
            int bestScore = -1;
            for (Type t = type; t != null && t != typeof(object); t = t.BaseType) {
                foreach (PropertyInfo p in t.GetProperties(BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly)) {
                    if (p.GetIndexParameters().Length > 0 || p.IsDefined(typeof(XmlIgnoreAttribute), true)) {
                        continue;
                    }
                    var element = (XmlElementAttribute)Attribute.GetCustomAttribute(p, typeof(XmlElementAttribute), true);
                    string name = element != null && !string.IsNullOrEmpty(element.ElementName) ? element.ElementName : p.Name;
                    int score = string.Equals(name, elementName, StringComparison.Ordinal) ? 2 : string.Equals(name, elementName, StringComparison.OrdinalIgnoreCase) ? 1 : 0;
                    if (score > 0 && (p.CanWrite || IsListType(p.PropertyType)) && score > bestScore) {
                        best = p;
                        bestScore = score;
                    }
                }
                if (bestScore == 2) {
                    break;
                }
            }
            return best;
        }

        private static bool IsListType(Type type) {
            return type != typeof(string) && type != typeof(byte[]) && typeof(IList).IsAssignableFrom(type) || (type.IsGenericType && type.GetGenericTypeDefinition() == typeof(IList<>));
        }

        private void ReadPropertyValue(object o, PropertyInfo property) {
            Type type = property.PropertyType;
            if (IsListType(type)) {
                Type itemType = type.IsGenericType ? type.GetGenericArguments()[0] : typeof(object);
                var list = property.GetValue(o, null) as IList;
                if (list == null || list.IsReadOnly || list.IsFixedSize) {
                    list = (IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(itemType));
                    if (property.CanWrite) {
                        property.SetValue(o, list, null);
                    }
                }
                if (Reader.IsEmptyElement) {
                    Reader.Skip();
                    return;
                }
                Reader.ReadStartElement();
                Reader.MoveToContent();
                while (Reader.NodeType != XmlNodeType.EndElement && Reader.NodeType != XmlNodeType.None) {
                    if (Reader.NodeType == XmlNodeType.Element) {
                        list.Add(ReadValue(itemType));
                    }
                    else {
                        UnknownNode(null);
                    }
                    Reader.MoveToContent();
                }
                ReadEndElement();
                return;
            }
            property.SetValue(o, ReadValue(type), null);
        }

        /// <summary>
        /// Reads the element at the reader as a value of the type.
        /// </summary>
        private object ReadValue(Type type) {
            if (type == typeof(Garvibex.SchemaEngine.SchemaElements.SysEntry)) {
                return Read133_SysEntry(true, true);
            }
            if (type == typeof(object)) {
                XmlQualifiedName xsiType = GetXsiType();
                return xsiType == null ? Reader.ReadElementString() : ReadTypedPrimitive(xsiType);
            }
            if (type == typeof(byte[])) {
                string text = Reader.ReadElementString();
                return text.Length == 0 ? new byte[0] : Convert.FromBase64String(text);
            }
            Type underlying = Nullable.GetUnderlyingType(type);
            if (underlying != null) {
                if (ReadNull()) {
                    return null;
                }
                return ConvertText(underlying, Reader.ReadElementString());
            }
            if (type == typeof(string) || type.IsEnum || type.IsPrimitive || type == typeof(decimal) || type == typeof(DateTime) || type == typeof(Guid)) {
                return ConvertText(type, Reader.ReadElementString());
            }
            return ReadObjectByMembers(type, true);
        }

        private static object ConvertText(Type type, string text) {
            if (type == typeof(string)) return text;
            if (type.IsEnum) return ParseEnumText(type, text);
            if (type == typeof(bool)) return XmlConvert.ToBoolean(text);
            if (type == typeof(int)) return XmlConvert.ToInt32(text);
            if (type == typeof(long)) return XmlConvert.ToInt64(text);
            if (type == typeof(short)) return XmlConvert.ToInt16(text);
            if (type == typeof(byte)) return XmlConvert.ToByte(text);
            if (type == typeof(double)) return XmlConvert.ToDouble(text);
            if (type == typeof(float)) return XmlConvert.ToSingle(text);
            if (type == typeof(decimal)) return XmlConvert.ToDecimal(text);
            if (type == typeof(DateTime)) return XmlConvert.ToDateTime(text, XmlDateTimeSerializationMode.RoundtripKind);
            if (type == typeof(Guid)) return XmlConvert.ToGuid(text);
            return Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
        }

        private static readonly Dictionary<Type, Dictionary<string, long>> _enumTexts = new Dictionary<Type, Dictionary<string, long>>();

        /// <summary>
        /// The text the writer class writes for each value of the enum, taken from its write
        /// method for that enum; member names where it has none.
        /// </summary>
        private static Dictionary<string, long> EnumTexts(Type enumType) {
            lock (_enumTexts) {
                Dictionary<string, long> texts;
                if (_enumTexts.TryGetValue(enumType, out texts)) {
                    return texts;
                }
                texts = new Dictionary<string, long>(StringComparer.Ordinal);
                MethodInfo write = typeof(XmlSerializationWriterSchemaContainerData).GetMethods(BindingFlags.NonPublic | BindingFlags.Instance)
                    .FirstOrDefault(m => m.ReturnType == typeof(string) && m.GetParameters().Length == 1 && m.GetParameters()[0].ParameterType == enumType);
                var writer = write != null ? new XmlSerializationWriterSchemaContainerData() : null;
                foreach (object value in Enum.GetValues(enumType)) {
                    long number = Convert.ToInt64(value, CultureInfo.InvariantCulture);
                    string text = Enum.GetName(enumType, value);
                    if (write != null) {
                        try {
                            text = (string)write.Invoke(writer, new[] { value });
                        }
                        catch (TargetInvocationException) {
                        }
                    }
                    if (text != null && !texts.ContainsKey(text)) {
                        texts.Add(text, number);
                    }
                }
                _enumTexts.Add(enumType, texts);
                return texts;
            }
        }

        /// <summary>
        /// Parses enum text as the writer writes it: the text of one value, the texts of several
        /// values separated by spaces for a flags enum, or a number.
        /// </summary>
        private static object ParseEnumText(Type enumType, string text) {
            text = (text ?? string.Empty).Trim();
            Dictionary<string, long> texts = EnumTexts(enumType);
            long value;
            if (texts.TryGetValue(text, out value) || long.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out value)) {
                return Enum.ToObject(enumType, value);
            }
            value = 0;
            foreach (string part in text.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)) {
                long partValue;
                if (!texts.TryGetValue(part, out partValue)) {
                    throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "'{0}' is not a value of {1}.", part, enumType.Name));
                }
                value |= partValue;
            }
            return Enum.ToObject(enumType, value);
        }
    }
}
