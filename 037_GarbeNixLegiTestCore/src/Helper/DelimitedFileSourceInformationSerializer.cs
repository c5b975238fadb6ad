/*
 * Writes a DelimitedFileSourceInformation to a binary stream and reads it back in a fixed field
 * order. That order is a header marker, a format version, the layout fields, optional encoding and
 * culture names, the file name, the column list, the file content and the TreatEmptyAsNull flag.
 * Reading checks the marker and then uses the version to skip fields that older streams lack. Any
 * change to Serialize therefore needs a new SerializationVersion and a matching branch in
 * Deserialize.
 */
using System.Diagnostics.CodeAnalysis;


namespace GarbeNix.LegiTest.Core.Helper
{
    public static class DelimitedFileSourceInformationSerializer
    {
        private const int Header = 293534834;
        /// <summary>
        /// Deserialize reads the file content only when the stored version is above 1, and
        /// TreatEmptyAsNull only when it is above 2.
        /// </summary>
        private const int SerializationVersion = 3;

        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive, leaveOpen = true")]
        public static byte[] WriteToByteArray(DelimitedFileSourceInformation information)
        {
            using (var ms = new System.IO.MemoryStream())
            {
                // leaveOpen is true so disposing the writer does not close ms, and disposing it
                // before ToArray flushes everything written.
                using (var writer = new System.IO.BinaryWriter(ms, System.Text.Encoding.UTF8, true))
                {
                    Serialize(information, writer);
                }

                return ms.ToArray();
            }
        }

        public static void Serialize(DelimitedFileSourceInformation information, System.IO.BinaryWriter writer)
        {
            if (information == null) throw new System.ArgumentNullException("information");
            if (writer == null) throw new System.ArgumentNullException("writer");

            // Every value below is read back by Deserialize in this exact order; reordering either
            // side shifts all later fields.
            writer.Write(Header);
            writer.Write(SerializationVersion);

            writer.Write(information.Delimiter);
            writer.Write(information.Quote);
            writer.Write(information.HasHeaders);
            writer.Write(information.LinesToSkip);

            // Optional values are written as a presence flag followed by the value, so a null
            // Encoding or Culture costs one byte and reads back as null.
            var hasEncoding = information.Encoding != null;
            writer.Write(hasEncoding);
            if (hasEncoding)
            {
                writer.Write(information.Encoding.WebName);
            }

            var hasCulture = information.Culture != null;
            writer.Write(hasCulture);
            if (hasCulture)
            {
                writer.Write(information.Culture.Name);
            }

            FileSourceInformationSerializer.WriteString(writer, information.FileName);
            FileSourceInformationSerializer.WriteColumnList(information.Columns, writer);
            FileSourceInformationSerializer.WriteString(writer, information.FileContent);

            writer.Write(information.TreatEmptyAsNull);
        }

        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive, leaveOpen = true")]
        public static DelimitedFileSourceInformation ReadFromByteArray(byte[] array)
        {
            using (var ms = new System.IO.MemoryStream(array))
            {
                using (var reader = new System.IO.BinaryReader(ms, System.Text.Encoding.UTF8))
                {
                    return Deserialize(reader);
                }
            }
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "DelimitedFileInformation", Justification = "Is correct.")]
        public static DelimitedFileSourceInformation Deserialize(System.IO.BinaryReader reader)
        {
            if (reader == null) throw new System.ArgumentNullException("reader");

            // A stream that does not start with Header fails here before any field is read.
            if (reader.ReadInt32() != Header) throw new System.IO.InvalidDataException("Header was not correct while deserializing DelimitedFileInformation instance.");
            var d = new DelimitedFileSourceInformation();
            // The value read into encoding is the format version written by Serialize; a value of
            // 0 or below leaves every field at its default.
            var encoding = reader.ReadInt32();
            if (encoding > 0)
            {
                d.Delimiter = reader.ReadChar();
                d.Quote = reader.ReadChar();
                d.HasHeaders = reader.ReadBoolean();
                d.LinesToSkip = reader.ReadInt32();
                if (reader.ReadBoolean())
                {
                    d.Encoding = System.Text.Encoding.GetEncoding(reader.ReadString());
                }
                if (reader.ReadBoolean())
                {
                    d.Culture = System.Globalization.CultureInfo.GetCultureInfo(reader.ReadString());
                }
                if (reader.ReadBoolean())
                {
                    d.FileName = reader.ReadString();
                }
                FileSourceInformationSerializer.ReadColumnList(reader, d.Columns);
            }
            // Streams of version 1 stop after the column list, so FileContent stays null.
            if (encoding > 1)
            {
                if (reader.ReadBoolean())
                {
                    d.FileContent = reader.ReadString();
                }
            }
            if (encoding > 2)
            {
                d.TreatEmptyAsNull = reader.ReadBoolean();
            }
            return d;
        }
    }
}
