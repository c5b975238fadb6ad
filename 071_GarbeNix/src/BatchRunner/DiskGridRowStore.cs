namespace BatchRunner
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.IO;
	using System.Threading;
	using GarbeNix.Common.Sql.RowStoreGrid;

	/// <summary>
	/// A disk based backing store implementation, with support for pre-sorting the underlying data only.
	/// </summary>
	internal class DiskGridRowStore : RowStoreBase, IEnumerable<IGridRow>, IDisposable
	{
		readonly BinaryReader bodyBufferReader;
		readonly string path;
		readonly FileStream storageStream;
		readonly BinaryWriter storageWriter;
		Action<IGridRow> insert;
		bool _disposed;
		IList<ITypeHandler> typeHandlers;

		/// <summary>
		/// Writers take the write lock; each open enumerator holds the read lock until disposed, so
		/// rows cannot be added during a read.
		/// </summary>
		readonly ReaderWriterLockSlim rwSlimLock = new ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion);


		public DiskGridRowStore()
		{
			path = Path.GetTempFileName();

			storageStream = new FileStream(path, FileMode.Create, FileAccess.ReadWrite, FileShare.None);
			storageWriter = new BinaryWriter(storageStream);
			bodyBufferReader = new BinaryReader(storageStream);

			// Until SetTypeHandlers runs, any Add fails rather than writing rows with no handlers.
			insert = a => { throw new InvalidOperationException("Type handlers have not been set on the disk grid row store."); };
		}

		~DiskGridRowStore() { Dispose(false); }


		/// <summary>
		/// Rows in store
		/// </summary>
		public int Count { get; private set; }

		/// <summary>
		/// Rows are appended at the end of the stream.
		/// </summary>
		public void Add(IGridRow row)
		{
			rwSlimLock.EnterWriteLock();

			try
			{
				storageStream.Seek(0, SeekOrigin.End);
				insert(row);

				Count++;
			}
			finally
			{
				rwSlimLock.ExitWriteLock();
			}
		}

		public void Clear()
		{
			// The count is reset and the file is emptied, so later adds start again at the
			// beginning of the file.
			Count = 0;
			storageStream.SetLength(0);
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		public IEnumerator<IGridRow> GetEnumerator()
		{
			if (typeHandlers == null)
				throw new InvalidOperationException("Type handlers have not been set on the disk grid row store.");

			return new RowEnumerator(this);
		}

		IEnumerator IEnumerable.GetEnumerator() { return this.GetEnumerator(); }

		public void SetTypeHandlers(IList<ITypeHandler> handlers)
		{
			if (handlers == null)
				throw new ArgumentNullException("handlers");

			if (handlers.Count == 0)
				throw new InvalidOperationException("At least one type handler must be supplied.");

			// Handlers are copied so later changes to the caller's list do not alter how stored
			// rows are read back.
			typeHandlers = new List<ITypeHandler>(handlers);

			insert = row => row.Serialize(storageWriter, typeHandlers);
		}

		public void Sort(IComparer<IGridRow> gridRowKeyComparer)
		{
			if (typeHandlers == null)
				throw new InvalidOperationException("Type handlers have not been set on the disk grid row store.");

			// Disk rows are read back only in insertion order, so they must be added already
			// sorted.
			throw new InvalidOperationException("Disk based sets must be pre-sorted in order to use a key based comparison.");
		}

		protected virtual void Dispose(bool disposing)
		{
			if (!_disposed)
			{
				if (disposing)
				{
					storageStream.Dispose();
					storageWriter.Dispose();
					bodyBufferReader.Dispose();
					rwSlimLock.Dispose();
				}

				try
				{
					// Temp file removal is best effort; an IOException is ignored so disposal and
					// finalization do not throw.
					File.Delete(path);
				}
				catch (IOException)
				{
				}

				_disposed = true;
			}
		}

		sealed class RowEnumerator : IEnumerator<GridRow>
		{
			readonly DiskGridRowStore rowStore;

			bool _disposed;
			int _rowsServed;
			long _position;

			GridRow current;

			/// <summary>
			/// Reset rewinds this enumerator's read position; the read lock is held from here until Dispose, so
			/// every enumerator must be disposed or writers block.
			/// </summary>
			public RowEnumerator(DiskGridRowStore rowStore)
			{
				this.rowStore = rowStore;

				Reset();
				this.rowStore.rwSlimLock.EnterReadLock();
			}

			~RowEnumerator() { Dispose(false); }


			public GridRow Current
			{
				get { return current; }
				private set { current = value; }
			}

			object IEnumerator.Current { get { return this.Current; } }

			public void Dispose()
			{
				Dispose(true);
				GC.SuppressFinalize(this);
			}

			public bool MoveNext()
			{
				// Reading stops at Count rows, not end of file, so bytes past Count are never
				// read.
				if (_rowsServed == rowStore.Count)
				{
					return false;
				}

				rowStore.storageStream.Position = _position;
				Current = GridRow.Deserialize(rowStore.bodyBufferReader, rowStore.typeHandlers);
				_position = rowStore.storageStream.Position;

				_rowsServed++;

				return true;
			}

			public void Reset()
			{
				// Reset moves this enumerator's own read position; the
				// enumerator's own row count is not cleared.
				_position = 0;
			}

			void Dispose(bool disposing)
			{
				if (!_disposed)
				{
					if (disposing)
					{
						_disposed = true;

						// The read lock is released only on Dispose, not from the finalizer;
						// ReaderWriterLockSlim expects release on the acquiring thread.
						rowStore.rwSlimLock.ExitReadLock();
					}

					_disposed = true;
				}
			}
		}
	}
}
