#pragma warning disable 1591

namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("XmlSerializer", "1")]
    [System.Diagnostics.CodeAnalysis.ExcludeFromCodeCoverageAttribute()]
    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {

        public void Write137_SchemaContainerData(object o) {
            WriteStartDocument();
        
            if (o == null) {
                WriteNullTagLiteral(@"SchemaContainerData", @"");
                return;
            }

            TopLevelElement();
            Write136_SchemaContainerData(@"SchemaContainerData", @"", ((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o), true, false);
        }
        
        private void Write136_SchemaContainerData(string n, string ns, global::Garvibex.SchemaEngine.Container.SchemaContainerData o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }

            if (!needType && (object)o.GetType() != typeof(global::Garvibex.SchemaEngine.Container.SchemaContainerData)) throw CreateUnknownTypeException(o);
            
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SchemaContainerData", @"");
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> entries = (System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o).ObjectEntryList;
            if (entries != null) {
                WriteStartElement(@"ObjectEntryList", @"", null, false);
                for (int index = 0; index < ((System.Collections.ICollection)entries).Count; index++) {
                    Write133_SysEntry(@"SysEntry", @"", entries[index], true, false);
                }
                WriteEndElement();
            }
            WriteElementString(@"Name", @"", ((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o).Name);
            WriteElementString(@"ServerType", @"", Write134_DatabaseServerType(((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o).ServerType));
            WriteElementString(@"ServerVersion", @"", Write135_DatabaseServerVersion(((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o).ServerVersion));
            WriteElementString(@"DatabaseCollationName", @"", ((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o).DatabaseCollationName);
            WriteElementString(@"ServiceBrokerGUID", @"", ((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o).ServiceBrokerGuid);
            WriteElementString(@"IsAzure", @"", ((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o).IsAzure.ToString(global::System.Globalization.CultureInfo.InvariantCulture));
            WriteElementString(@"ServerName", @"", ((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o).ServerName);
            WriteElementString(@"DatabaseName", @"", ((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o).DatabaseName);
            WriteElementString(@"DefaultSchemaName", @"", ((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o).DefaultSchemaName);
            WriteElementString(@"OriginalSource", @"", ((global::Garvibex.SchemaEngine.Container.SchemaContainerData)o).OriginalSource);
            WriteEndElement(o);
        }
        
        private string Write135_DatabaseServerVersion(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.Unknown: s = @"Unknown"; break;
                case Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServerUnknown: s = @"SQL_Server_Unknown"; break;
                case Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2000: s = @"SQL_Server_2000"; break;
                case Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2005: s = @"SQL_Server_2005"; break;
                case Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2008: s = @"SQL_Server_2008"; break;
                case Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2012: s = @"SQL_Server_2012"; break;
                case Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2014: s = @"SQL_Server_2014"; break;
                case Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2016: s = @"SQL_Server_2016"; break;
                case Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2017: s = @"SQL_Server_2017"; break;
                default: throw CreateInvalidEnumValueException(((long)(v)).ToString(global::System.Globalization.CultureInfo.InvariantCulture), @"Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion");
            }
            return s;
        }

        private string Write134_DatabaseServerType(Garvibex.SchemaEngine.Enumerations.DatabaseServerType v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.DatabaseServerType.Unknown: s = @"Unknown"; break;
                case Garvibex.SchemaEngine.Enumerations.DatabaseServerType.SqlServer: s = @"SQL_Server"; break;
                default: throw CreateInvalidEnumValueException(((long)(v)).ToString(global::System.Globalization.CultureInfo.InvariantCulture), @"Garvibex.SchemaEngine.Enumerations.DatabaseServerType");
            }
            return s;
        }
    }

}
#pragma warning restore 1591
