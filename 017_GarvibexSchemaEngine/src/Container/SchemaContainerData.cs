namespace Garvibex.SchemaEngine.Container
{
    using System.Collections.Generic;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.IO;
    using System.Text;
    using System.Xml;
    using System.Xml.Serialization;

    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.SchemaElements;

    /// <summary>
    /// This is the XML form of a container's schema description: server details, collation,
    /// connection source and object scripts, written by WriteToXml and read back by ReadFromXml.
    /// </summary>
    public class SchemaContainerData
    {
        // ------------------------------------------------
        // Properties for serializer.
        // ------------------------------------------------
        public string Name { get; set; }

        public SchemaContainerData()
        {
            // These defaults stay in place when a file leaves out the version or type elements.
            this.ServerVersion    = Enumerations.DatabaseServerVersion.SqlServerUnknown;
            this.ServerType       = Enumerations.DatabaseServerType.Unknown;
            // The list starts empty, so a file with no object entries loads as an empty list.
            this.ObjectEntryList = new List<SchemaElements.SysEntry>();
        }

        public string  DatabaseCollationName    { get; set; }
        public string  ServiceBrokerGuid        { get; set; }

        public bool    IsAzure                  { get; set; }

        public string  ServerName               { get; set; }
        public string  DatabaseName             { get; set; }

        public string  DefaultSchemaName        { get; set; }

        /// <summary>
        /// Only the encrypted form reaches the XML file, and the plain text is encrypted again on
        /// every read of this property. The setter decrypts on load, so a value that cannot be
        /// decrypted fails deserialization here.
        /// </summary>
        public string  OriginalSource
        {
            get
            {
                // Encrypt connection string.
                return StringEncrypt.Encrypt(this.OriginalSourcePlainText);
            }
            set
            {
                // Decrypt connection string.
                this.OriginalSourcePlainText = StringEncrypt.Decrypt(value);
            }
        }
        // Not serialized.
        internal string OriginalSourcePlainText  { get; set; }


        /// <summary>
        /// List of database script
        /// </summary>
        /// <returns>Database scripts as list.</returns>
        public List<SysEntry> ObjectEntryList { get; set; }


        // ------------------------------------------------
        // Server type and version.
        // ------------------------------------------------
        public DatabaseServerType    ServerType    { get; set; }
        public DatabaseServerVersion ServerVersion { get; set; }

        /// <summary>
        /// Write dataset information to file
        /// </summary>
        /// <param name="fileName">File name with path</param>
        internal void WriteToXml(string fileName)
        {
            // Define serializer
            XmlSerializer serializer = new SchemaContainerDataSerializer();

            // Create file stream to write file.
            using (TextWriter writer = new StreamWriter(fileName, false, Encoding.UTF8))
            {
                // Serialise and write all content.
                serializer.Serialize(writer, this);
            }
        }

        /// <summary>
        /// The stream reader detects the encoding from a byte order mark, falling back to the
        /// system default encoding. A file written by WriteToXml always starts with a UTF-8 mark.
        /// Character checking is off, so characters not valid in XML do not stop the load.
        /// </summary>
        internal static SchemaContainerData ReadFromXml(string fileName)
        {
            // Define serializer
            XmlSerializer serializer = new SchemaContainerDataSerializer();

            // Create object to retrieve.
            SchemaContainerData result;

            // Open file for read.
            using (FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read))
            {
                // Create a stream reader from that file stream.  
                using (TextReader reader = new StreamReader(fs, Encoding.Default, true))  // true will detect unicode for the file automaticly.
                {
                    // Setup the reader to ignore invalid characters
                    XmlReaderSettings settings = new XmlReaderSettings { CheckCharacters = false };

                    // Create an XmlReader
                    using (XmlReader xmlReader = XmlReader.Create(reader, settings))
                    {

                        // Read from file.
                        result = (SchemaContainerData)serializer.Deserialize(xmlReader);
                    }
                }
            }

            // Opening the file throws if it does not exist.
            return result;
        }
    }
}
