/*
 * Keeps grid rows serialized in a temporary file and reads them back in the order they were added.
 * Rows can only be added after SetTypeHandlers replaces the initial throwing add delegate with one
 * that appends each row using a copy of the handlers. Each enumerator holds the store's read lock
 * until it is disposed and keeps its own byte offset into the shared stream. Add takes the write
 * lock, so it cannot proceed while an enumerator is still undisposed. Dispose closes the stream,
 * writer, reader and lock, then tries to delete the temporary file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using GarbeNix.Common.Ssis;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    /// <summary>
    /// A grid row store that uses disk to store grid rows.
    /// </summary>
    internal class DiskGridRowStore : IGridRowStore
    {
        /// <summary>
        /// Class used to enumerate rows inside the row store.
        /// </summary>
        private sealed class DiskGridRowStoreEnumerator : IEnumerator<GridRow>
        {
            private readonly DiskGridRowStore _rowStore;
            /// <summary>
            /// Rows returned so far; MoveNext compares it with the store's Count to know when to
            /// stop.
            /// </summary>
            private int _rowsServed;
            /// <summary>
            /// Byte offset in the storage file where this enumerator's next row begins.
            /// </summary>
            private long _position;
            private bool _disposed; 

            public DiskGridRowStoreEnumerator(DiskGridRowStore rowStore)
            {
                // Reset rewinds this enumerator's own read position, so rows come back in the
                // order they were added.
                _rowStore = rowStore;
                // The read lock is released only in Dispose(true), so the enumerator must be
                // disposed (foreach does this) before Add can take the write lock.
                _rowStore._lock.EnterReadLock();
                Reset();
            }

            ~DiskGridRowStoreEnumerator()
            {
                Dispose(false);
            }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }

            private void Dispose(bool disposing)
            {
                if (!_disposed)
                {
                    if (disposing)
                    {
                        _rowStore._lock.ExitReadLock();
                        _disposed = true;
                    }
                    _disposed = true;
                }
            }

            public bool MoveNext()
            {
                // Ends after Count rows rather than at end of stream; with Count 3, three calls
                // return true and the fourth returns false.
                if (_rowsServed == _rowStore.Count)
                {
                    return false;
                }

                // The stream and reader are shared with Add and other enumerators, so the saved
                // offset is restored before every read.
                _rowStore._storageStream.Position = _position;
                Current = GridRow.Deserialize(_rowStore._reader, _rowStore._typeHandlers);
                // Where this row ended is where the next row starts.
                _position = _rowStore._storageStream.Position;
                _rowsServed++;

                return true;
            }

            public void Reset()
            {
                _position = 0;
            }

            public GridRow Current { get; private set; }

            object IEnumerator.Current
            {
                get { return Current; }
            }
        }

        /// <summary>
        /// Recursion support lets one thread hold several read locks, for example two open
        /// enumerators.
        /// </summary>
        private readonly ReaderWriterLockSlim _lock = new ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion);
        private readonly string _storageFile;
        private readonly FileStream _storageStream;
        private readonly BinaryWriter _writer;
        private readonly BinaryReader _reader;
        /// <summary>
        /// Starts as a delegate that always throws; SetTypeHandlers swaps in the one that writes
        /// rows.
        /// </summary>
        private Action<IGridRow> _add;
        private bool _disposed;
        private IList<ITypeHandler> _typeHandlers;

        public DiskGridRowStore()
        {
            _storageFile = Path.GetTempFileName();
            _storageStream = new FileStream(_storageFile, FileMode.Create, FileAccess.ReadWrite, FileShare.None);
            _writer = new BinaryWriter(_storageStream);
            _reader = new BinaryReader(_storageStream);
            _add = (IGridRow _) => { throw new InvalidOperationException("Type handlers have not been set on the disk grid row store."); };
        }

        #region IEnumerable<IGridRow> Members

        public IEnumerator<IGridRow> GetEnumerator()
        {
            if (_typeHandlers == null)
            {
                throw new InvalidOperationException("Type handlers have not been set on the disk grid row store.");
            }
            return new DiskGridRowStoreEnumerator(this);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion

        #region IGridRowStore Members

        public int Count { get; private set; }

        public void Clear()
        {
            // Truncating the file discards every stored row, so Count must return to zero with it.
            _storageStream.SetLength(0);
            Count = 0;
        }

        public void SetTypeHandlers(IList<ITypeHandler> handlers)
        {
            if (handlers == null)
            {
                throw new ArgumentNullException("handlers");
            }
            if (handlers.Count == 0)
            {
                throw new InvalidOperationException("At least one type handler must be supplied.");    
            }
            // Copied so that later changes to the caller's list do not alter how stored rows are
            // written or read.
            _typeHandlers = new List<ITypeHandler>(handlers);
            _add = row =>
            {
                // Enumerators move the shared position, so each write first seeks to the end to
                // append.
                _storageStream.Seek(0, SeekOrigin.End);
                row.Serialize(_writer, _typeHandlers);
            };
        }

        public void Add(IGridRow row)
        {
            _lock.EnterWriteLock();
            try
            {
                // Count is incremented only after serialization returns without throwing.
                _add(row);
                Count++;
            } 
            finally
            {
                _lock.ExitWriteLock();
            }
        }

        public void Sort(IComparer<IGridRow> gridRowKeyComparer)
        {
            if(_typeHandlers == null)
            {
                throw new InvalidOperationException("Type handlers have not been set on the disk grid row store.");
            } 
            // Even with handlers set, sorting is refused; rows must already be added in the wanted
            // order.
            throw new InvalidOperationException("Disk based sets must be pre-sorted in order to use a key based comparison.");
        }

        ~DiskGridRowStore()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    _storageStream.Dispose();
                    _writer.Dispose();
                    _reader.Dispose();
                    _lock.Dispose();
                }

                // Runs on both the Dispose and finalizer paths; an IOException from the delete is
                // ignored so disposal still completes.
                try
                {
                    File.Delete(_storageFile);
                }
                catch (IOException)
                {
                }

                _disposed = true;
            }
        }

        #endregion
    }
}
