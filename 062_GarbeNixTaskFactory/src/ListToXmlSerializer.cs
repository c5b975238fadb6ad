/*
 * Converts a List<T> to an XML string and back with XmlSerializer, going through UTF-8 bytes held
 * in a MemoryStream in both directions.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;


namespace GarbeNix.TaskFactory
{
    public static class ListToXmlSerializer
    {
        /// <summary>
        /// Any exception during serialization, for example a T that XmlSerializer cannot handle, is
        /// swallowed and yields an empty string, which DeserializeListObject turns back into an
        /// empty list.
        /// </summary>
        public static string SerializeListObject<T>(List<T> obj)
        {
            try
            {
                MemoryStream inMemoryStream = new MemoryStream();


                XmlSerializer xmlSerializer = new XmlSerializer(typeof(List<T>));
                XmlTextWriter xmlWriter = new XmlTextWriter(inMemoryStream, Encoding.UTF8);
                xmlSerializer.Serialize(xmlWriter, obj);
                return UTF8ByteArrayToString(inMemoryStream.ToArray());

            }
            catch
            {
                return string.Empty;
            }
        }



        public static List<T> DeserializeListObject<T>(string xml)
        {
            // Null or empty input returns a new empty list instead of throwing, but malformed XML
            // is not caught and throws from Deserialize.
            if (string.IsNullOrEmpty(xml))
                return new List<T>();

            XmlSerializer xmlSerializer = new XmlSerializer(typeof(List<T>));
            MemoryStream inMemoryStream = new MemoryStream(StringToUTF8ByteArray(xml));
            return (List<T>)xmlSerializer.Deserialize(inMemoryStream);
        }


        static string UTF8ByteArrayToString(Byte[] characters)
        {
            UTF8Encoding encoding = new UTF8Encoding();
            return encoding.GetString(characters);
        }


        static Byte[] StringToUTF8ByteArray(String pXmlString)
        {
            UTF8Encoding encoding = new UTF8Encoding();
            return encoding.GetBytes(pXmlString);
        }
    }

}
