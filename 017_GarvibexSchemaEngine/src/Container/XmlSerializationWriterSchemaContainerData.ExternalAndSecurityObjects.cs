#pragma warning disable 1591

namespace Garvibex.SchemaEngine.Container {
    using System;
    using System.Xml;
    using System.Xml.Serialization;
    
    
    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        
        private void Write123_SysFullTextPropertyListEntry(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextPropertyListEntry)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysFullTextPropertyListEntry", @"");
            WriteElementString(@"PropertyName", @"", ((global::System.String)o.@PropertyName));
            WriteElementStringRaw(@"PropertySetGuid", @"", System.Xml.XmlConvert.ToString((global::System.Guid)((global::System.Guid)o.@PropertySetGuid)));
            WriteElementStringRaw(@"PropertyIntID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@PropertyIntID)));
            WriteElementString(@"PropertyDescription", @"", ((global::System.String)o.@PropertyDescription));
            WriteEndElement(o);
        }
        
        private void Write141_SysExternalTable(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalTable o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalTable)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysExternalTable", @"");
            WriteElementString(@"Name", @"", ((global::System.String)o.@Name));
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ObjectId)));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@PrincipalId)));
            WriteElementStringRaw(@"SchemaID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@SchemaId)));
            WriteElementStringRaw(@"ParentObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ParentObjectId)));
            WriteElementStringRaw(@"UsesAnsiNulls", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@UsesAnsiNulls)));
            WriteElementStringRaw(@"DataSourceId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@DataSourceId)));
            WriteElementStringRaw(@"FileFormatId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@FileFormatId)));
            WriteElementString(@"Location", @"", ((global::System.String)o.@Location));
            WriteElementString(@"RejectType", @"", ((global::System.String)o.@RejectType));
            WriteElementStringRaw(@"RejectValue", @"", System.Xml.XmlConvert.ToString((global::System.Double)o.@RejectValue));
            if (o.@RejectSampleValue.HasValue) {
                WriteElementStringRaw(@"RejectSampleValue", @"", System.Xml.XmlConvert.ToString((global::System.Double)o.@RejectSampleValue.Value));
            }
            if (o.@DistributionType.HasValue) {
                WriteElementStringRaw(@"DistributionType", @"", System.Xml.XmlConvert.ToString((global::System.Byte)((global::System.Int32)o.@DistributionType.Value)));
            }
            WriteElementStringRaw(@"ShardingColId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ShardingColId)));
            WriteElementString(@"RemoteSchemaName", @"", ((global::System.String)o.@RemoteSchemaName));
            WriteElementString(@"RemoteObjectName", @"", ((global::System.String)o.@RemoteObjectName));
            WriteEndElement(o);
        }
        
        private void Write10_SysDatabaseScopedCredential(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseScopedCredential o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseScopedCredential)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysDatabaseScopedCredential", @"");
            WriteElementStringRaw(@"CredentialId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@CredentialId)));
            WriteElementString(@"Name", @"", ((global::System.String)o.@Name));
            WriteElementString(@"CredentialIdentity", @"", ((global::System.String)o.@CredentialIdentity));
            WriteEndElement(o);
        }
        
        private void Write139_SysExternalDataSource(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalDataSource o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalDataSource)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysExternalDataSource", @"");
            WriteElementStringRaw(@"DataSourceId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@DataSourceId)));
            WriteElementString(@"Name", @"", ((global::System.String)o.@Name));
            WriteElementString(@"Location", @"", ((global::System.String)o.@Location));
            WriteElementStringRaw(@"DataSourceType", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@DataSourceType)));
            WriteElementString(@"ResourceManagerLocation", @"", ((global::System.String)o.@ResourceManagerLocation));
            WriteElementStringRaw(@"CredentialId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@CredentialId)));
            WriteElementString(@"DatabaseName", @"", ((global::System.String)o.@DatabaseName));
            WriteElementString(@"ShardMapName", @"", ((global::System.String)o.@ShardMapName));
            WriteEndElement(o);
        }
        
        private void Write140_SysExternalFileFormat(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalFileFormat o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysExternalFileFormat)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysExternalFileFormat", @"");
            WriteElementStringRaw(@"FileFormatId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@FileFormatId)));
            WriteElementString(@"Name", @"", ((global::System.String)o.@Name));
            WriteElementString(@"FormatType", @"", ((global::System.String)o.@FormatType));
            WriteElementString(@"FieldTerminator", @"", ((global::System.String)o.@FieldTerminator));
            WriteElementString(@"StringDelimiter", @"", ((global::System.String)o.@StringDelimiter));
            WriteElementString(@"DateFormat", @"", ((global::System.String)o.@DateFormat));
            WriteElementStringRaw(@"UseTypeDefault", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@UseTypeDefault)));
            WriteElementString(@"SerdeMethod", @"", ((global::System.String)o.@SerdeMethod));
            WriteElementString(@"RowTerminator", @"", ((global::System.String)o.@RowTerminator));
            WriteElementString(@"Encoding", @"", ((global::System.String)o.@Encoding));
            WriteElementString(@"DataCompression", @"", ((global::System.String)o.@DataCompression));
            WriteEndElement(o);
        }
        
        private void Write144_SysSecurityPolicy(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPolicy o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPolicy)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysSecurityPolicy", @"");
            WriteElementString(@"Name", @"", ((global::System.String)o.@Name));
            WriteElementStringRaw(@"ObjectID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ObjectId)));
            WriteElementStringRaw(@"PrincipalID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@PrincipalId)));
            WriteElementStringRaw(@"SchemaID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@SchemaId)));
            WriteElementStringRaw(@"IsEnabled", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsEnabled)));
            WriteElementStringRaw(@"IsNotForReplication", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsNotForReplication)));
            WriteElementStringRaw(@"UsesDatabaseCollation", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@UsesDatabaseCollation)));
            WriteElementStringRaw(@"IsSchemaBound", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsSchemaBound)));
            {
                global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate> predicates = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate>)((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate>)((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate>)o.@SecurityPredicates));
                if (((System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate>)predicates) != null) {
                    WriteStartElement(@"SecurityPredicates", @"", null, false);
                    for (int i = 0; i < ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate>)predicates).Count; i++) {
                        Write143_SysSecurityPredicate(@"SysSecurityPredicate", @"", ((global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate)((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate>)predicates)[i]), true, false);
                    }
                    WriteEndElement();
                }
            }
            WriteEndElement(o);
        }
        
        private void Write16_SysColumnEncryptionKeyValue(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysColumnEncryptionKeyValue)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysColumnEncryptionKeyValue", @"");
            WriteElementStringRaw(@"IsValid", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsValid)));
            WriteElementStringRaw(@"ColumnMasterKeyId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ColumnMasterKeyId)));
            WriteElementStringRaw(@"EncryptedValue", @"", FromByteArrayBase64(((global::System.Byte[])o.@EncryptedValue)));
            WriteElementString(@"EncryptionAlgorithmName", @"", ((global::System.String)o.@EncryptionAlgorithmName));
            WriteEndElement(o);
        }
        
        private void Write143_SysSecurityPredicate(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSecurityPredicate)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysSecurityPredicate", @"");
            WriteElementStringRaw(@"IsValid", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsValid)));
            WriteElementStringRaw(@"SecurityPredicateId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@SecurityPredicateId)));
            WriteElementStringRaw(@"TargetObjectId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@TargetObjectId)));
            WriteElementString(@"PredicateDefinition", @"", ((global::System.String)o.@PredicateDefinition));
            WriteElementString(@"PredicateType", @"", Write142_PredicateType(((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PredicateType)o.@PredicateType)));
            WriteElementStringRaw(@"Operation", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((int)o.@Operation)));
            WriteEndElement(o);
        }
        
        private global::System.String Write142_PredicateType(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PredicateType v) {
            string s = null;
            switch (v) {
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PredicateType.Filter: s = @"Filter"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.PredicateType.Block: s = @"Block"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)v).ToString(System.Globalization.CultureInfo.InvariantCulture), @"Garvibex.SchemaEngine.Enumerations.SchemaElements.PredicateType");
            }
            return s;
        }
        
        private global::System.String Write130_GeneratedAlwaysType(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.GeneratedAlwaysType v) {
            string s = null;
            switch (v) {
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.GeneratedAlwaysType.None: s = @"None"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.GeneratedAlwaysType.AsRowStart: s = @"AsRowStart"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.GeneratedAlwaysType.AsRowEnd: s = @"AsRowEnd"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)v).ToString(System.Globalization.CultureInfo.InvariantCulture), @"Garvibex.SchemaEngine.Enumerations.SchemaElements.GeneratedAlwaysType");
            }
            return s;
        }
        
        private global::System.String Write129_EncryptionType(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType v) {
            string s = null;
            switch (v) {
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType.None: s = @"None"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType.Deterministic: s = @"Deterministic"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType.Randomized: s = @"Randomized"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)v).ToString(System.Globalization.CultureInfo.InvariantCulture), @"Garvibex.SchemaEngine.Enumerations.SchemaElements.EncryptionType");
            }
            return s;
        }
        
        private void Write145_SysRemoteDatabase(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteDatabase o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysRemoteDatabase)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysRemoteDatabase", @"");
            WriteElementStringRaw(@"RemoteDatabaseId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@RemoteDatabaseId)));
            WriteElementString(@"RemoteDatabaseName", @"", ((global::System.String)o.@RemoteDatabaseName));
            WriteElementStringRaw(@"DataSourceId", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@DataSourceId)));
            WriteElementStringRaw(@"FederatedServiceAccount", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)o.@FederatedServiceAccount));
            WriteEndElement(o);
        }
        
        private global::System.String Write107_SpatialIndexGridDensity(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity v) {
            string s = null;
            switch (v) {
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity.Low: s = @"Low"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity.Medium: s = @"Medium"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexGridDensity.High: s = @"High"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)v).ToString(System.Globalization.CultureInfo.InvariantCulture), @"Garvibex.SchemaEngine.Enumerations.SpatialIndexGridDensity");
            }
            return s;
        }
        
        private global::System.String Write106_SpatialIndexCoordinateType(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType v) {
            string s = null;
            switch (v) {
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType.Geometry: s = @"Geometry"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.SpatialIndexCoordinateType.Geography: s = @"Geography"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)v).ToString(System.Globalization.CultureInfo.InvariantCulture), @"Garvibex.SchemaEngine.Enumerations.SpatialIndexCoordinateType");
            }
            return s;
        }
        
        private void Write104_SysServiceContractMessageUsage(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractMessageUsage)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysServiceContractMessageUsage", @"");
            WriteElementStringRaw(@"MessageTypeID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@MessageTypeID)));
            WriteElementStringRaw(@"IsSentByInitiator", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsSentByInitiator)));
            WriteElementStringRaw(@"IsSentByTarget", @"", System.Xml.XmlConvert.ToString((global::System.Boolean)((global::System.Boolean)o.@IsSentByTarget)));
            WriteEndElement(o);
        }
        
        private void Write102_SysServiceContractUsage(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysServiceContractUsage)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysServiceContractUsage", @"");
            WriteElementStringRaw(@"ServiceContractID", @"", System.Xml.XmlConvert.ToString((global::System.Int32)((global::System.Int32)o.@ServiceContractID)));
            WriteEndElement(o);
        }
        
        private global::System.String Write100_ServiceMessageTypeValidation(global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation v) {
            string s = null;
            switch (v) {
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.None: s = @"None"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.NoValidation: s = @"NoValidation"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.Xml: s = @"XML"; break;
                case global::Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.Empty: s = @"Empty"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)v).ToString(System.Globalization.CultureInfo.InvariantCulture), @"Garvibex.SchemaEngine.Enumerations.ServiceMessageTypeValidation");
            }
            return s;
        }
        
        private void Write98_SysEventNotificationEventType(string n, string ns, global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysEventNotificationEventType)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysEventNotificationEventType", @"");
            WriteElementString(@"Type", @"", Write97_EventNotificationEvent(o.@Type));
            WriteEndElement(o);
        }
    }
}

#pragma warning restore 1591
