#region Imports

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Xml;
using System.Xml.Linq;

using GarbeNix.Common.Serialization;

#endregion

namespace GarbeNix.Common.Helper {
    /// <summary>
    /// Extensions for the IXElementSerializable interface.
    /// </summary>
    public static class XElementSerializableExtensions {
        /// <summary>
        ///   Stores the contents in an XML string.
        /// </summary>
        /// <param name = "item">Item to store as string.</param>
        /// <returns>The string content.</returns>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "item" /> is a <see langword = "null" />.</para>
        /// </exception>
        public static string SaveContentAsString(this IXElementSerializable item) {
            // Invariant culture keeps any culture-dependent formatting done through this writer
            // the same on every machine. A StringWriter reports UTF-16, so the XML declaration in
            // the result names that encoding.
            using (StringWriter stringWriter = new StringWriter(CultureInfo.InvariantCulture)) {
                // Any ArgumentNullException for a null item comes from the TextWriter overload,
                // which checks its arguments before writing.
                item.SaveContentTo(stringWriter);
                return stringWriter.ToString();
            }
        }

        /// <summary>
        ///   Stores the contents in an XML string inside a byte array.
        /// </summary>
        /// <param name = "item">Item to store as string.</param>
        /// <returns>The encrypted data.</returns>
        public static byte[] SaveContentAsEncryptedArray(this IXElementSerializable item) {
            // The inner encrypting stream must be disposed before ToArray, so that any buffered or
            // final encrypted bytes reach the memory stream first.
            using (MemoryStream stream = new MemoryStream()) {
                using (Stream encryptedWriteStream = StreamEncrypt.Encrypt(stream)) {
                    // The payload is always gzip-compressed before encryption, so
                    // LoadContentFromEncryptedArray must read it back with compression on as well.
                    item.SaveContentTo(encryptedWriteStream, true);
                }

                // ToArray still works after the memory stream has been closed, so this stays
                // correct even if disposing the encrypting stream also closes the stream under it.
                return stream.ToArray();
            }
        }

        /// <summary>
        ///   Loads the contents from an XML string.
        /// </summary>
        /// <param name = "item">Item to load data into.</param>
        /// <param name="data">The XML string to read the values from.</param>
        public static T LoadContentFromString<T>(this T item, string data) where T : IXElementSerializable {
            // A null data string makes the StringReader constructor throw before anything is
            // loaded.
            using (StringReader reader = new StringReader(data)) {
                item.LoadContentFrom(reader);
            }

            // The same instance is returned, filled in, so calls can be chained, as in new
            // Foo().LoadContentFromString(xml).
            return item;
        }

        /// <summary>
        ///   Loads the contents from an encrypted byte array.
        /// </summary>
        /// <param name = "item">Item to load data into.</param>
        /// <param name="data">The array to read the values from.</param>
        public static T LoadContentFromEncryptedArray<T>(this T item, byte[] data) where T : IXElementSerializable {
            using (MemoryStream stream = new MemoryStream(data)) {
                // The order here mirrors SaveContentAsEncryptedArray: decrypt first, then
                // decompress. Data not written by that method will fail at one of these two steps.
                using (Stream encryptedReadStream = StreamEncrypt.Decrypt(stream)) {
                    item.LoadContentFrom(encryptedReadStream, true);
                }
            }

            return item;
        }

        /// <summary>
        ///   Stores the contents in an XML file.
        /// </summary>
        /// <param name = "item">Item to store as a file.</param>
        /// <param name = "fileName">Name of the file.</param>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "item" /> is a <see langword = "null" />.</para>
        ///   <para>- or -</para>
        ///   <para>
        ///     <paramref name = "fileName" /> is a <see langword = "null" />.</para>
        /// </exception>
        public static void SaveContentTo(this IXElementSerializable item, string fileName) {
            // Writes plain XML with no compression. A file saved this way must be loaded with
            // isCompressed set to false.
            item.SaveContentTo(fileName, false);
        }

        /// <summary>
        ///   Stores the contents in an XML file.
        /// </summary>
        /// <param name = "item">Item to store as a file.</param>
        /// <param name = "isCompressed">Indicates that the file should be compressed.</param>
        /// <param name = "fileName">Name of the file.</param>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "item" /> is a <see langword = "null" />.</para>
        ///   <para>- or -</para>
        ///   <para>
        ///     <paramref name = "fileName" /> is a <see langword = "null" />.</para>
        /// </exception>
        public static void SaveContentTo(this IXElementSerializable item, string fileName, bool isCompressed) {
            if (item == null) {
                throw new ArgumentNullException("item");
            }

            // An empty file name is rejected with the same exception type as a null one.
            if (string.IsNullOrEmpty(fileName)) {
                throw new ArgumentNullException("fileName");
            }

            // Missing parent folders are created first, because FileStream does not create
            // directories.
            FileHelper.EnsureDirectoryExistsForFile(fileName);

            // FileMode.Create replaces any existing file completely, so no trailing bytes from a
            // longer earlier version are left behind.
            using (FileStream stream = new FileStream(fileName, FileMode.Create, FileAccess.Write)) {
                item.SaveContentTo(stream, isCompressed);
            }
        }

        /// <summary>
        ///   Loads the contents from an XML file.
        /// </summary>
        /// <param name = "item">Item to load data into.</param>
        /// <param name = "fileName">Name of the file.</param>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "item" /> is a <see langword = "null" />.</para>
        ///   <para>- or -</para>
        ///   <para>
        ///     <paramref name = "fileName" /> is a <see langword = "null" />.</para>
        /// </exception>
        public static void LoadContentFrom(this IXElementSerializable item, string fileName) {
            item.LoadContentFrom(fileName, false);
        }

        /// <summary>
        ///   Loads the contents from an XML file.
        /// </summary>
        /// <param name = "item">Item to load data into.</param>
        /// <param name = "isCompressed">Indicates that the file is compressed.</param>
        /// <param name = "fileName">Name of the file.</param>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "item" /> is a <see langword = "null" />.</para>
        ///   <para>- or -</para>
        ///   <para>
        ///     <paramref name = "fileName" /> is a <see langword = "null" />.</para>
        /// </exception>
        public static void LoadContentFrom(this IXElementSerializable item, string fileName, bool isCompressed) {
            if (item == null) {
                throw new ArgumentNullException("item");
            }

            if (string.IsNullOrEmpty(fileName)) {
                throw new ArgumentNullException("fileName");
            }

            // The file must already exist. A missing file throws FileNotFoundException, not an
            // ArgumentException.
            using (FileStream stream = new FileStream(fileName, FileMode.Open, FileAccess.Read)) {
                item.LoadContentFrom(stream, isCompressed);
            }
        }

        /// <summary>
        ///   Stores the contents in a stream.
        /// </summary>
        /// <param name = "item">Item to store as a stream.</param>
        /// <param name = "stream">Stream to store the item in.</param>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "item" /> is a <see langword = "null" />.</para>
        ///   <para>- or -</para>
        ///   <para>
        ///     <paramref name = "stream" /> is a <see langword = "null" />.</para>
        /// </exception>
        public static void SaveContentTo(this IXElementSerializable item, Stream stream) {
            item.SaveContentTo(stream, false);
        }

        /// <summary>
        ///   Stores the contents in a stream.
        /// </summary>
        /// <param name = "item">Item to store as a stream.</param>
        /// <param name = "isCompressed">Indicates that the file should be compressed.</param>
        /// <param name = "stream">Stream to store the item in.</param>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "item" /> is a <see langword = "null" />.</para>
        ///   <para>- or -</para>
        ///   <para>
        ///     <paramref name = "stream" /> is a <see langword = "null" />.</para>
        /// </exception>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "Keep open specified as true")]
        public static void SaveContentTo(this IXElementSerializable item, Stream stream, bool isCompressed) {
            if (item == null) {
                throw new ArgumentNullException("item");
            }

            if (stream == null) {
                throw new ArgumentNullException("stream");
            }

            // CheckCharacters is off so that characters not allowed in XML pass through without an
            // error. The readers turn the same check off so that such output can be read back.
            XmlWriterSettings settings = new XmlWriterSettings {
                Indent = true,
                CheckCharacters = false
            };

            // The whole element tree is built in memory before any byte is written, so an
            // exception thrown by ToXElement leaves the stream untouched.
            var doc = new XDocument(item.ToXElement());

            if (isCompressed) {
                // leaveOpen is true, so disposing the gzip stream flushes the compressed footer
                // but leaves the caller's stream open. The caller keeps ownership of that stream.
                using (GZipStream gzipStream = new GZipStream(stream, CompressionMode.Compress, true)) {
                    using (XmlWriter xmlWriter = XmlWriter.Create(gzipStream, settings)) {
                        if (xmlWriter.WriteState != WriteState.Error) {
                            // Argument and invalid-operation errors raised while saving are
                            // passed on to the caller. In that case the stream can hold partial or
                            // empty output.
                            try {
                                doc.Save(xmlWriter);
                            }
#pragma warning disable 168
                            catch (ArgumentException) {
                                throw;
                            }
                            catch (InvalidOperationException) {
                                throw;
                            }
#pragma warning restore 168
                        }
                    }
                }
            }
            else {
                // The XmlWriter is disposed here, and by default it also closes the caller's
                // stream, unlike the compressed branch above.
                using (XmlWriter xmlWriter = XmlWriter.Create(stream, settings)) {
                    if (xmlWriter.WriteState != WriteState.Error) {
                        try {
                            doc.Save(xmlWriter);
                        }
#pragma warning disable 168
                        catch (ArgumentException) {
                            throw;
                        }
                        catch (InvalidOperationException) {
                            throw;
                        }
#pragma warning restore 168
                    }
                }
            }
        }

        /// <summary>
        ///   Stores the contents in a text write.
        /// </summary>
        /// <param name = "item">Item to store as a text write.</param>
        /// <param name = "writer">TextWriter to store the item in.</param>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "item" /> is a <see langword = "null" />.</para>
        ///   <para>- or -</para>
        ///   <para>
        ///     <paramref name = "writer" /> is a <see langword = "null" />.</para>
        /// </exception>
        public static void SaveContentTo(this IXElementSerializable item, TextWriter writer) {
            if (item == null) {
                throw new ArgumentNullException("item");
            }

            if (writer == null) {
                throw new ArgumentNullException("writer");
            }

            // No Indent setting here, unlike the Stream overload, so string output comes out on a
            // single line.
            var doc = new XDocument(item.ToXElement());
            XmlWriterSettings settings = new XmlWriterSettings { CheckCharacters = false };

            using (XmlWriter xmlWriter = XmlWriter.Create(writer, settings)) {
                // Errors from Save are not caught on this path, so they reach the caller, as in
                // the Stream overload.
                if (xmlWriter.WriteState != WriteState.Error) {
                    doc.Save(xmlWriter);
                }
            }
        }

        /// <summary>
        ///   Loads the contents from a stream.
        /// </summary>
        /// <param name = "item">Item to store contents in.</param>
        /// <param name = "stream">Stream to read the contents from.</param>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "item" /> is a <see langword = "null" />.</para>
        ///   <para>- or -</para>
        ///   <para>
        ///     <paramref name = "stream" /> is a <see langword = "null" />.</para>
        /// </exception>
        public static void LoadContentFrom(this IXElementSerializable item, Stream stream) {
            item.LoadContentFrom(stream, false);
        }

        /// <summary>
        ///   Loads the contents from a stream.
        /// </summary>
        /// <param name = "item">Item to store contents in.</param>
        /// <param name = "stream">Stream to read the contents from.</param>
        /// <param name = "isCompressed">Indicates that the stream is compressed.</param>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "item" /> is a <see langword = "null" />.</para>
        ///   <para>- or -</para>
        ///   <para>
        ///     <paramref name = "stream" /> is a <see langword = "null" />.</para>
        /// </exception>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "Keep open specified as true")]
        public static void LoadContentFrom(this IXElementSerializable item, Stream stream, bool isCompressed) {
            if (item == null) {
                throw new ArgumentNullException("item");
            }

            if (stream == null) {
                throw new ArgumentNullException("stream");
            }

            XDocument doc;

            XmlReaderSettings settings = new XmlReaderSettings { CheckCharacters = false };

            if (isCompressed) {
                // leaveOpen is true, so the caller's stream is still open after decompression. A
                // stream that is not gzip data fails with an InvalidDataException.
                using (GZipStream gzipStream = new GZipStream(stream, CompressionMode.Decompress, true)) {
                    using (XmlReader xmlReader = XmlReader.Create(gzipStream, settings)) {
                        doc = XDocument.Load(xmlReader);
                    }
                }
            }
            else {
                // Disposing this reader closes the caller's stream, unlike the compressed branch.
                using (XmlReader xmlReader = XmlReader.Create(stream, settings)) {
                    doc = XDocument.Load(xmlReader);
                }
            }

            // Only the root element is handed on. Any declaration, comments or processing
            // instructions outside it are dropped.
            item.FromXElement(doc.Root);
        }

        /// <summary>
        ///   Loads the contents from a text reader.
        /// </summary>
        /// <param name = "item">Item to store contents in.</param>
        /// <param name = "reader">Reader to read the contents from.</param>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "item" /> is a <see langword = "null" />.</para>
        ///   <para>- or -</para>
        ///   <para>
        ///     <paramref name = "reader" /> is a <see langword = "null" />.</para>
        /// </exception>
        public static void LoadContentFrom(this IXElementSerializable item, TextReader reader) {
            if (item == null) {
                throw new ArgumentNullException("item");
            }

            if (reader == null) {
                throw new ArgumentNullException("reader");
            }

            XDocument doc;

            var settings = new XmlReaderSettings { CheckCharacters = false };

            using (XmlReader xmlReader = XmlReader.Create(reader, settings)) {
                doc = XDocument.Load(xmlReader);
            }

            item.FromXElement(doc.Root);
        }

        /// <summary>
        ///   Converts a serializable object, into a parented XElement.
        /// </summary>
        /// <param name = "serializable">The serializable object that are to based the XElement off of.</param>
        /// <param name = "parentElementName">Name of the element that will be parenting the element that will be returned.</param>
        /// <returns>An XElement that parents the serializable object</returns>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "serializable" /> is a <see langword = "null" />.</para>
        /// </exception>
        /// <example>
        /// 	<code>
        /// 	   <![CDATA[
        /// <DropZone name="dropZone">
        ///  <Item name="item">
        ///     <Subset name="child" />
        ///  </Item>
        ///  </DropZone>
        ///  ]]>
        /// </code>
        /// </example>
        public static XElement ToXElement(this IXElementSerializable serializable, [Localizable(false)] string parentElementName) {
            if (serializable == null) {
                throw new ArgumentNullException("serializable");
            }

            // The item's own element becomes the only child of a new element, as in the example
            // above. parentElementName is converted to an XName, which throws if the name is null.
            return new XElement(parentElementName, serializable.ToXElement());
        }

        /// <summary>
        ///   Converts an enumerable of serializable object, into a parented XElement.
        /// </summary>
        /// <param name = "serializable">The serializable object that are to based the XElement off of.</param>
        /// <param name = "parentElementName">Name of the element that will be parenting the element that will be returned.</param>
        /// <returns>An XElement that parents the serializable object</returns>
        /// <exception cref = "ArgumentNullException">
        ///   <para>
        ///     <paramref name = "serializable" /> is a <see langword = "null" />.</para>
        /// </exception>
        /// <example>
        /// 	<code>
        /// 	   <![CDATA[
        /// <DropZone name="dropZone">
        ///  <Item name="item1">
        ///     <Subset name="child1" />
        ///  </Item>
        ///  <Item name="item2">
        ///     <Subset name="child2" />
        ///  </Item>
        ///  </DropZone>
        ///  ]]>
        /// </code>
        /// </example>
        public static XElement ToXElement<T>(this IEnumerable<T> serializable, [Localizable(false)] string parentElementName) where T : IXElementSerializable {
            if (serializable == null) {
                throw new ArgumentNullException("serializable");
            }

            // An empty sequence still produces the parent element, with no children.
            XElement x = new XElement(parentElementName);
            // Children are added in the order the sequence yields them, and that order is kept in
            // the output.
            serializable.Each(item => x.Add(item.ToXElement()));
            return x;
        }
    }
}
