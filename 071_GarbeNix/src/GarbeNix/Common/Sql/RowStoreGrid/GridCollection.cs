/*
 * Collects one grid per result set of a data reader and stores them all as one gzip-compressed
 * binary block, in a byte array, a file or any stream. Reading checks a four-byte signature and a
 * positive version, then asks Grid to deserialize the counted number of grids. Writing emits the
 * same header followed by each grid's serialized form, in list order. The collection owns its
 * grids: disposing it disposes each one, and a failed read disposes the partly built collection
 * before rethrowing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// DiskBased records the flag given at construction. The methods that add grids take their own
    /// flag, which is passed on to each new Grid.
    /// </summary>
    [Serializable]
    public class GridCollection : IEnumerable<Grid>, IDisposable
    {
        private const int SerializationVersion = 1;
        private readonly List<Grid> _gridsList = new List<Grid>();
        private bool _disposed;

        public GridCollection(bool diskBased)
        {
            DiskBased = diskBased;
        }

        public GridCollection(IDataReader reader, bool diskBased)
            : this(diskBased)
        {
            FromDataReader(reader, diskBased);
        }

        ~GridCollection()
        {
            Dispose(false);
        }

        /// <summary>
        /// True only if every grid can serialize. An empty collection yields true.
        /// </summary>
        public bool CanSerialize
        {
            get
            {
                return (from x in _gridsList
                        select x.CanSerialize).All(x => x);
            }
        }

        public int Count
        {
            get { return _gridsList.Count; }
        }

        public bool DiskBased { get; private set; }

        public Grid this[int index]
        {
            get { return _gridsList[index]; }
        }

        public static GridCollection ReadFromByteArray(byte[] source, bool diskBased)
        {
            // The whole collection is read and built before the memory stream over the array is
            // disposed.
            using (var stm = new MemoryStream(source))
            {
                return ReadFromStream(stm, diskBased);
            }
        }

        public static GridCollection ReadFromFile(string fileName, bool diskBased)
        {
            using (var stm = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                return ReadFromStream(stm, diskBased);
            }
        }

        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "KeepOpen = true")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "GridCollection", Justification = "Is correct.")]
        public static GridCollection ReadFromStream(Stream stream, bool diskBased)
        {
            // leaveOpen is true, so the caller's stream stays open when the BinaryReader disposes
            // the GZipStream. UTF-8 is the encoding for the reader's string reads.
            using (var s = new GZipStream(stream, CompressionMode.Decompress, true))
            using (var reader = new BinaryReader(s, Encoding.UTF8))
            {
                // The signature bytes must match the four written by WriteToStream, in the same
                // order, before anything else is read.
                CheckSignatureByte(reader, 'B');
                CheckSignatureByte(reader, 'G');
                CheckSignatureByte(reader, 'C');
                CheckSignatureByte(reader, 'D');
                var version = reader.ReadInt32();
                // Any positive version is accepted. Zero or a negative value falls through to the
                // InvalidDataException below.
                if (version > 0)
                {
                    var gridCount = reader.ReadInt32();
                    GridCollection gc = null;
                    try
                    {
                        gc = new GridCollection(diskBased);
                        for (var i = 0; i < gridCount; i++)
                        {
                            gc._gridsList.Add(Grid.Deserialize(reader, diskBased));
                        }

                        return gc;
                    }
                    catch
                    {
                        if (gc != null)
                        {
                            gc.Dispose();
                        }
                        throw;
                    }
                }
                throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize GridCollection instance with serialization version of {0}", version));
            }
        }

        /// <summary>
        /// Adds one grid per result set. The set the reader is on is taken first, then each later
        /// set reached through NextResult.
        /// </summary>
        public void AddFromDataReader(IDataReader reader, bool diskBased)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            AddGrid(reader, diskBased);
            while (reader.NextResult())
            {
                AddGrid(reader, diskBased);
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public void FromDataReader(IDataReader reader, bool diskBased)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            // Clearing the list first means the collection afterwards holds only this reader's
            // result sets.
            _gridsList.Clear();
            AddFromDataReader(reader, diskBased);
        }

        public IEnumerator<Grid> GetEnumerator()
        {
            return _gridsList.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public byte[] WriteToByteArray()
        {
            using (var stm = new MemoryStream())
            {
                WriteToStream(stm);
                // WriteToStream disposes its GZipStream before returning, which flushes the
                // compressed data, so ToArray sees the complete output.
                return stm.ToArray();
            }
        }

        public void WriteToFile(string fileName)
        {
            using (var stm = new FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.None))
            {
                WriteToStream(stm);
            }
        }

        public void WriteToStream(Stream stream)
        {
            // The compressor leaves the target stream open. Disposing the writer and the
            // GZipStream at the end of this block writes the final compressed bytes.
            using (var s = new GZipStream(stream, CompressionMode.Compress, true))
            using (var writer = new BinaryWriter(s, Encoding.UTF8))
            {
                writer.Write((byte)'B');
                writer.Write((byte)'G');
                writer.Write((byte)'C');
                writer.Write((byte)'D');
                writer.Write(SerializationVersion);
                writer.Write(_gridsList.Count);
                _gridsList.Each(x => x.Serialize(writer));
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    // Only an explicit Dispose disposes the grids. The finalizer path just marks
                    // the collection disposed.
                    _gridsList.Each(x => x.Dispose());
                }

                _disposed = true;
            }
        }

        private static void CheckSignatureByte(BinaryReader reader, char value)
        {
            if (reader.ReadByte() != (byte)value)
            {
                throw new InvalidDataException("Grid collection binary store did not have a valid signature.");
            }
        }

        private void AddGrid(IDataReader reader, bool diskBased)
        {
            // Result sets without columns are skipped, so grid indexes count only the sets that
            // had fields, not the reader's result-set numbering.
            if (reader.FieldCount > 0)
            {
                _gridsList.Add(new Grid(reader, diskBased));
            }
        }
    }
}
