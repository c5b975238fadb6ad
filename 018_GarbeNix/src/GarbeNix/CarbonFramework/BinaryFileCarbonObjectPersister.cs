/*
 * Stores carbon object trees and patch containers as gzip-compressed files at one fixed path. Each
 * method opens the file and layers a GZipStream over it. It then hands that stream to a
 * CarbonReader or CarbonWriter, which reads or writes the tree or patch format. Saves replace the
 * whole file, and loads require the file to exist. The path is the only state, so a Load returns
 * what an earlier Save wrote only when both are given the same file name.
 */
namespace GarbeNix.CarbonFramework
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.IO.Compression;

    /// <summary>
    ///     The <see cref="BinaryFileCarbonObjectPersister" /> implements persistence of <see cref="ICarbonObject" /> to a file.
    ///     It implements <see cref="GarbeNix.CarbonFramework.ICarbonObjectPersister" /> and <see cref="ICarbonPatchPersister" />.
    /// </summary>
    public class BinaryFileCarbonObjectPersister : ICarbonObjectPersister, ICarbonPatchPersister
    {
        /// <summary>
        /// Path used by all four methods; it is set once in the constructor, so every load and save
        /// of an instance targets the same file.
        /// </summary>
        private readonly string _fileName;

        /// <summary>
        ///     Constructs a new instance of persister.
        /// </summary>
        /// <param name="fileName">File name of the file.</param>
        public BinaryFileCarbonObjectPersister(string fileName)
        {
            // Both null and empty names are rejected with ArgumentNullException, so the methods
            // never open an empty path.
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }

            this._fileName = fileName;
        }

        /// <summary>
        ///     Loads carbon object tree from the file.
        /// </summary>
        /// <returns>The loaded carbon objects.</returns>
        [SuppressMessage(category: "Microsoft.Usage", checkId: "CA2202:Do not dispose objects multiple times", Justification = "GZipStream is called with leaveOpen = true.")]
        public ICarbonObjectRoot Load()
        {
            // FileMode.Open requires the file to exist; if it is missing, FileStream throws
            // FileNotFoundException before any decompression starts.
            using (FileStream fileStream = new FileStream(this._fileName, FileMode.Open, FileAccess.Read))
            {
                // With leaveOpen true, disposing the gzip stream leaves the file stream open, so
                // the outer using block is the only place that closes the file.
                GZipStream gzipStream = new GZipStream(fileStream, CompressionMode.Decompress, leaveOpen: true);
                try
                {
                    // The reader is disposed as soon as ReadTree returns, which happens before the
                    // finally block disposes the gzip stream.
                    using (CarbonReader reader = new CarbonReader(gzipStream, false))
                    {
                        return reader.ReadTree();
                    }
                }
                finally
                {
                    if (gzipStream != null)
                    {
                        ((IDisposable)gzipStream).Dispose();
                    }
                }
            }
        }

        /// <summary>
        ///     Loads carbon object patch from the file.
        /// </summary>
        /// <returns>Carbon container object.</returns>
        [SuppressMessage(category: "Microsoft.Usage", checkId: "CA2202:Do not dispose objects multiple times", Justification = "GZipStream is called with leaveOpen = true.")]
        public CarbonPatchContainer LoadPatch()
        {
            using (FileStream fileStream = new FileStream(this._fileName, FileMode.Open, FileAccess.Read))
            {
                using (GZipStream compressionStream = new GZipStream(fileStream, CompressionMode.Decompress, leaveOpen: true))
                {
                    // This reader uses the one-argument constructor, unlike the one in Load, and
                    // the finally block disposes it before the gzip stream's using block ends.
                    CarbonReader reader = new CarbonReader(compressionStream);
                    try
                    {
                        return reader.ReadPatch();
                    }
                    finally
                    {
                        if (reader != null)
                        {
                            ((IDisposable)reader).Dispose();
                        }
                    }
                }
            }
        }

        /// <summary>
        ///     Replaces content of the file with <paramref name="object" />.
        /// </summary>
        /// <param name="object">Carbon object, whose content should be saved.</param>
        [SuppressMessage(category: "Microsoft.Usage", checkId: "CA2202:Do not dispose objects multiple times", Justification = "GZipStream is called with leaveOpen = true.")]
        public void Save(ICarbonObject @object)
        {
            // FileMode.Create truncates an existing file, so a save replaces the file's whole
            // content instead of appending to it.
            using (FileStream fileStream = new FileStream(this._fileName, FileMode.Create, FileAccess.Write))
            {
                // The nesting sets the disposal order: writer first, then the gzip stream writes
                // its final compressed block into the still-open file stream, and only then does
                // the file close.
                using (GZipStream compressionStream = new GZipStream(fileStream, CompressionMode.Compress, leaveOpen: true))
                {
                    using (CarbonWriter writer = new CarbonWriter(compressionStream))
                    {
                        writer.WriteTree(@object);
                    }
                }
            }
        }

        /// <summary>
        ///     Saves patch content to the file.
        /// </summary>
        /// <param name="container">Container with object content.</param>
        [SuppressMessage(category: "Microsoft.Usage", checkId: "CA2202:Do not dispose objects multiple times", Justification = "GZipStream is called with leaveOpen = true.")]
        public void SavePatch(CarbonPatchContainer container)
        {
            // Same create-and-truncate layering and disposal order as Save, differing only in
            // writing a patch container instead of a tree.
            using (FileStream fileStream = new FileStream(this._fileName, FileMode.Create, FileAccess.Write))
            {
                using (GZipStream compressionStream = new GZipStream(fileStream, CompressionMode.Compress, leaveOpen: true))
                {
                    using (CarbonWriter writer = new CarbonWriter(compressionStream))
                    {
                        writer.WritePatch(container);
                    }
                }
            }
        }
    }
}
