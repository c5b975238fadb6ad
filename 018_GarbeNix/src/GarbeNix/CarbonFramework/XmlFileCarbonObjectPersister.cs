using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.IO.Compression;
using System.Xml.Linq;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Provides a layer of abstraction over the transfer of XML to a stream.
    /// <para>
    /// Note that this class is specific to the Node/Project object layout.
    /// A more general CarbonObject-to-XML method can be done with XDocuments by using <see cref="XmlCarbonObjectPersister"/>.
    /// </para>
    /// </summary>
    public class XmlFileCarbonObjectPersister : ICarbonObjectPersister
    {
        /// <summary>
        /// Stores the filename.
        /// </summary>
        private readonly string fileName;

        /// <summary>
        /// Initializes a new instance of the <see cref="XmlFileCarbonObjectPersister"/> class.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        public XmlFileCarbonObjectPersister(string fileName)
        {
            // An empty name is rejected along with null, although both raise
            // ArgumentNullException.
            if (string.IsNullOrEmpty(fileName))
            {
                throw new System.ArgumentNullException("fileName");
            }

            this.fileName = fileName;
        }

        /// <summary>
        /// Loads an object from this instance.
        /// </summary>
        /// <returns>A carbon object representing the file.</returns>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "GZipStream is called with leaveOpen = true.")]
        public ICarbonObjectRoot Load()
        {
            // The file must hold gzip-compressed XML; plain XML cannot be read by this method.
            using (var fileStream = new FileStream(this.fileName, FileMode.Open, FileAccess.Read))
            using (var zip = new GZipStream(fileStream, CompressionMode.Decompress, true))
            {
                return XmlCarbonObjectPersister.FromXElement(XDocument.Load(zip).Root);
            }
        }

        /// <summary>
        /// Saves the specified object to the underlying persistence.
        /// </summary>
        /// <param name="object">The object to save.</param>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "GZipStream is called with leaveOpen = true.")]
        public void Save(ICarbonObject @object)
        {
            // Create truncates any existing file, so a failure partway through leaves a partial or
            // empty file behind.
            using (var fileStream = new FileStream(this.fileName, FileMode.Create, FileAccess.Write))
            using (var zip = new GZipStream(fileStream, CompressionMode.Compress, true))
            {
                // The gzip trailer is written only when the zip stream is disposed, which happens
                // before the file stream closes.
                XmlCarbonObjectPersister.ToXElement(@object).Save(zip);
            }
        }
    }
}
