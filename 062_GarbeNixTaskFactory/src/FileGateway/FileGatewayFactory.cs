/*
 * Maps a FileType to its concrete settings and file-properties types, then builds what a CSV
 * gateway needs. That means reader settings deserialized from XML, an IFileReader over a file, and
 * a CsvFileProperties describing it. Csv is the only type with a case in each switch. For any
 * other type GetFileReader and GetFileProperties return null, and GetFilePropertiesType returns
 * the abstract base.
 */
using System;
using System.IO;
using System.Text;
using System.Xml.Serialization;
using GarbeNix.TaskFactory.FileGateway.DataReaders;
using GarbeNix.TaskFactory.FileGateway.FileProperties;
using GarbeNix.TaskFactory.FileGateway.FileReaderSettings;

namespace GarbeNix.TaskFactory.FileGateway
{
    public static class FileGatewayFactory
    {
        /// <summary>
        /// Returns CsvFileReaderSettings whatever type is passed, so deserialization always targets
        /// that class.
        /// </summary>
        public static Type GetFileReaderSettingsType(FileType type)
        {
            return typeof(CsvFileReaderSettings);
        }

        public static Type GetFilePropertiesType(FileType type)
        {
            Type retVal = typeof(FilePropertiesBase);
            switch (type)
            {
                case FileType.Csv:
                    retVal = typeof(CsvFileProperties);
                    break;
            }

            return retVal;
        }

        public static dynamic GetFileReaderSettings(FileType type, string serializedFileReaderSettings)
        {
            Type specificType = GetFileReaderSettingsType(type);

            // A null or empty settings string yields a default instance: comma columns, CrLf rows,
            // quote qualifier, headers in the first row.
            if (string.IsNullOrEmpty(serializedFileReaderSettings))
            {
                return Activator.CreateInstance(specificType);
            }

            // The XML text is encoded as UTF-8 bytes and deserialized as the settings type;
            // XmlSerializer throws InvalidOperationException if the XML does not fit that type.
            var serializer = new XmlSerializer(specificType);
            var stream = new MemoryStream(new UTF8Encoding().GetBytes(serializedFileReaderSettings));
            return serializer.Deserialize(stream);
        }

        public static IFileReader GetFileReader(FileType type, string filePath, dynamic readerSettings)
        {
            IFileReader fileReader = null;
            switch (type)
            {
                case FileType.Csv:
                    // The caller must dispose the returned IFileReader to release the opened file,
                    // as CsvFileGateway does with using.
                    var reader = File.OpenText(filePath);
                    // The cast needs readerSettings to be a CsvFileReaderSettings at runtime; any
                    // other object throws InvalidCastException.
                    var csvFileReaderSettings = (CsvFileReaderSettings) readerSettings;
                    fileReader = new DataReaders.DelimitedFileReader(
                        reader,
                        csvFileReaderSettings.ColumnNamesInFirstRow,
                        Convert.ToChar(csvFileReaderSettings.ColumnDelimiter),
                        csvFileReaderSettings.RowDelimiter.ToChar(),
                        Convert.ToChar(csvFileReaderSettings.TextCharacter));
                    break;
            }
            return fileReader;
        }

        public static FilePropertiesBase GetFileProperties(FileType type, string sourceFilePath, string serializedFileReader, string filePropertiesValidationRules)
        {
            FilePropertiesBase retVal = null;
            switch (type)
            {
                case FileType.Csv:
                    // The settings string goes through the same deserialization, so an empty
                    // string gives the default CSV settings here too.
                    var csvS = (CsvFileReaderSettings) GetFileReaderSettings(type, serializedFileReader);
                    retVal = new CsvFileProperties(
                        sourceFilePath,
                        Convert.ToChar(csvS.ColumnDelimiter),
                        csvS.RowDelimiter.ToChar(),
                        Convert.ToChar(csvS.TextCharacter),
                        csvS.ColumnNamesInFirstRow,
                        shouldReadNumberOfRows: filePropertiesValidationRules.Contains("NumberOfRows"));
                    break;
            }
            return retVal;
        }
    }
}
