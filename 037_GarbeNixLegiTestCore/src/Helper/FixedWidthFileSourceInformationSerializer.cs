using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.FileHandling;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Binary layout of <see cref="FixedWidthFileSourceInformation"/>: header, version, then the fields in a fixed
    /// order (the fixed-width counterpart of <see cref="DelimitedFileSourceInformationSerializer"/>).
    /// </summary>
    public static class FixedWidthFileSourceInformationSerializer
    {
        private const int Header = 293534835;
        private const int SerializationVersion = 1;

        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "leaveOpen = true")]
        public static byte[] WriteToByteArray(this FixedWidthFileSourceInformation information)
        {
            using (var ms = new System.IO.MemoryStream())
            {
                using (var writer = new System.IO.BinaryWriter(ms, System.Text.Encoding.UTF8, true))
                {
                    Serialize(information, writer);
                }
                return ms.ToArray();
            }
        }

        public static void Serialize(FixedWidthFileSourceInformation information, System.IO.BinaryWriter writer)
        {
            if (information == null) throw new System.ArgumentNullException("information");
            if (writer == null) throw new System.ArgumentNullException("writer");

            writer.Write(Header);
            writer.Write(SerializationVersion);

            writer.Write((int)information.FileType);
            writer.Write(information.HasHeaders);
            writer.Write(information.LinesToSkip);

            writer.Write(information.Encoding != null);
            if (information.Encoding != null)
            {
                writer.Write(information.Encoding.WebName);
            }

            writer.Write(information.Culture != null);
            if (information.Culture != null)
            {
                writer.Write(information.Culture.Name);
            }

            FileSourceInformationSerializer.WriteString(writer, information.FileName);
            FileSourceInformationSerializer.WriteColumnList(information.Columns, writer);
            FileSourceInformationSerializer.WriteString(writer, information.FileContent);
            writer.Write(information.TreatEmptyAsNull);
        }

        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "leaveOpen = true")]
        public static FixedWidthFileSourceInformation ReadFromByteArray(byte[] array)
        {
            using (var ms = new System.IO.MemoryStream(array))
            {
                using (var reader = new System.IO.BinaryReader(ms, System.Text.Encoding.UTF8))
                {
                    return Deserialize(reader);
                }
            }
        }

        public static FixedWidthFileSourceInformation Deserialize(System.IO.BinaryReader reader)
        {
            if (reader == null) throw new System.ArgumentNullException("reader");

            if (reader.ReadInt32() != Header) throw new System.IO.InvalidDataException("Header was not correct while deserializing FixedWidthFileSourceInformation instance.");
            var d = new FixedWidthFileSourceInformation();
            var version = reader.ReadInt32();
            if (version > 0)
            {
                d.FileType = (FlatFileType)reader.ReadInt32();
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
                if (reader.ReadBoolean())
                {
                    d.FileContent = reader.ReadString();
                }
                d.TreatEmptyAsNull = reader.ReadBoolean();
            }
            return d;
        }
    }
}
