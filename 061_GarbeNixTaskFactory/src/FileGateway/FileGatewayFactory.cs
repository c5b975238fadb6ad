using System;
using System.IO;
using System.Text;
using System.Xml.Serialization;
using GarbeNix.TaskFactory.FileGateway.DataReaders;
using GarbeNix.TaskFactory.FileGateway.FileProperties;
using GarbeNix.TaskFactory.FileGateway.FileReaderSettings;

namespace GarbeNix.TaskFactory.FileGateway
{
    /// <summary>
    /// Creates file readers, file properties, and file reader settings.
    /// </summary>
    public static class FileGatewayFactory
    {
        /// <summary>
        /// Gets the type of the object that defines all of settings needed to process a file.
        /// </summary>
        /// <param name="type">The type of file that will be processed, used to determine the type of file reader settings UI to show.</param>
        /// <returns>
        /// The type of the file reader settings.
        /// </returns>
        public static Type GetFileReaderSettingsType(FileType type)
        {
            // The type argument is not consulted: every file type maps to CsvFileReaderSettings,
            // which the casts in GetFileReader and GetFileProperties depend on.
            return typeof(CsvFileReaderSettings);
        }

        /// <summary>
        /// Gets the type of the object that contains that properties of the file being read.
        /// </summary>
        /// <param name="type">The file type.</param>
        /// <returns>The type of file being read.</returns>
        public static Type GetFilePropertiesType(FileType type)
        {
            if (type == FileType.Delimited)
                return typeof(CsvFileProperties);

            // Any non-delimited type gets the base properties type, not a CSV-specific one.
            return typeof(FilePropertiesBase);
        }

        /// <summary>
        /// Deserializes the file reader settings that were used to read/process the file.
        /// </summary>
        /// <param name="type">The type of file being read.</param>
        /// <param name="serializedFileReaderSettings">The serialized file reader settings.</param>
        /// <returns>
        /// The type defined by <see cref="GetFileReaderSettingsType" />
        /// </returns>
        public static object GetFileReaderSettings(FileType type, string serializedFileReaderSettings)
        {
            Type settingsType = GetFileReaderSettingsType(type);

            // A null or empty string returns default settings, so a missing saved configuration
            // gives a fresh instance instead of a deserialization error.
            if (string.IsNullOrEmpty(serializedFileReaderSettings))
                return Activator.CreateInstance(settingsType);

            XmlSerializer serializer = new XmlSerializer(settingsType);
            // The XML string is encoded as UTF-8 bytes so the serializer can read it as a stream.
            MemoryStream stream = new MemoryStream(new UTF8Encoding().GetBytes(serializedFileReaderSettings));
            return serializer.Deserialize(stream);
        }

        /// <summary>
        /// Gets the file reader, used to actually read the file.  Loads the file as given by the filePath parameter.
        /// </summary>
        /// <param name="type">The type that defines how to process a given file.</param>
        /// <param name="filePath">The source file to be read/processed.</param>
        /// <param name="readerSettings">This is of <see cref="GetFileReaderSettingsType"/> type.</param>
        /// <returns>A file reader that is able to read/process the file.</returns>
        public static IFileReader GetFileReader(FileType type, string filePath, object readerSettings)
        {
            if (type == FileType.Delimited)
            {
                // The reader opened here is not closed in this method. It stays open for the
                // returned DelimitedFileReader to read from.
                StreamReader reader = File.OpenText(filePath);
                // The cast goes through dynamic, so it is resolved against the runtime type of the
                // settings. An object that cannot be converted fails here at run time.
                CsvFileReaderSettings settings = (CsvFileReaderSettings)(dynamic)readerSettings;
                return new DelimitedFileReader(reader, settings.ColumnNamesInFirstRow, Convert.ToChar(settings.ColumnDelimiter), settings.RowDelimiter.ToChar(), Convert.ToChar(settings.TextCharacter));
            }

            // Only delimited files get a reader. Callers must handle null for any other type.
            return null;
        }

        /// <summary>
        /// Gets the file properties, information about the file being read.
        /// </summary>
        /// <param name="type">The type of file being read.</param>
        /// <param name="sourceFilePath">The source file to read.</param>
        /// <param name="serializedFileReader">The serialized file reader settings.</param>
        /// <param name="filePropertiesValidationRules">The file properties validation rules that determine which file properties to load.</param>
        /// <returns>Returns the file properties of the file being processed - dependent upon <see cref="GetFilePropertiesType"/> </returns>
        public static FilePropertiesBase GetFileProperties(FileType type, string sourceFilePath, string serializedFileReader, string filePropertiesValidationRules)
        {
            if (type == FileType.Delimited)
            {
                CsvFileReaderSettings readerSettings = (CsvFileReaderSettings)(dynamic)GetFileReaderSettings(type, serializedFileReader);
                // The row count flag is a substring test on the rules text, so the rules string
                // must not be null.
                return new CsvFileProperties(sourceFilePath, Convert.ToChar(readerSettings.ColumnDelimiter), readerSettings.RowDelimiter.ToChar(), Convert.ToChar(readerSettings.TextCharacter), readerSettings.ColumnNamesInFirstRow, filePropertiesValidationRules.Contains("NumberOfRows"));
            }

            // Any non-delimited type yields null rather than base properties.
            return null;
        }
    }
}
