/*
 * Wraps Oracle's bulk-copy object, which it builds by reflection so that the build never
 * references the Oracle client assembly directly. The constructor looks up OracleBulkCopy,
 * OracleClob, OracleBlob, OracleCommand and OracleDataAdapter in the assembly that defines the
 * supplied connection's type. It keeps the bulk-copy instance plus three constructors, which later
 * produce LOB streams and data adapters on demand. Column mappings, settings and WriteToServer are
 * passed through to the bulk-copy instance by reflection. After Dispose the bulk-copy instance is
 * released, so the constructor must run first and Dispose last.
 */
using System;
using System.Data;
using System.Data.Common;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime;
using System.Reflection;
using System.IO;
using System.Collections;

namespace GarbeNix.TaskFactory.Components.Destinations.OracleUpsert
{
    class BulkCopyWrapper : IDisposable
    {
        private ConstructorInfo _blobConstructor;
        private ConstructorInfo _clobConstructor;
        private ConstructorInfo _dataAdapterConstructor;
        private DbConnection _connection;
        private IDisposable _wrapper;

        public BulkCopyWrapper(DbConnection connection)
        {

            _connection = connection;

            try
            {
                // Type names are qualified with the connection's own assembly name, so the types
                // always come from the same provider build as the connection. If a type is
                // missing, Type.GetType returns null and the next call throws, which the catch
                // below wraps.
                Type bulkType = Type.GetType("Oracle.DataAccess.Client.OracleBulkCopy, " + connection.GetType().Assembly.FullName);

                // The lookup asks for a constructor whose only parameter is exactly the
                // connection's runtime type.
                ConstructorInfo constructor = bulkType.GetConstructor(new Type[] { connection.GetType() });

                if (constructor == null)
                {
                    throw new Exception("Invalid connection manager type. Connection manager must support OracleBulkCopy class");
                }

				// Every accessor and WriteToServer works through this instance.
				_wrapper = (IDisposable)constructor.Invoke(new object[] { connection });

                // The CLOB and BLOB constructors take the connection; CreateNewBulkCopyClob and
                // CreateNewBulkCopyBlob cast what they create to Stream.
                _clobConstructor = Type.GetType("Oracle.DataAccess.Types.OracleClob, " + connection.GetType().Assembly.FullName)
                         .GetConstructor(new Type[] { connection.GetType() });

                _blobConstructor = Type.GetType("Oracle.DataAccess.Types.OracleBlob, " + connection.GetType().Assembly.FullName)
                         .GetConstructor(new Type[] { connection.GetType() });

                Type commandType = Type.GetType("Oracle.DataAccess.Client.OracleCommand, " + connection.GetType().Assembly.FullName);

                // The adapter constructor takes an OracleCommand, so the DbCommand later passed to
                // CreateNewNewDataAdapter must be that type at runtime.
                _dataAdapterConstructor = Type.GetType("Oracle.DataAccess.Client.OracleDataAdapter, " + connection.GetType().Assembly.FullName)
                        .GetConstructor(new Type[] { commandType });
            }
            catch (Exception ex)
            {
                throw new Exception("Cannot initialize oracle bulk copy support. You must have an Oracle.DataAccess.Client assembly registered in the GAC.", ex);
            }

        }

        public void AddColumnMapping(int columnIndex, string columnName)
        {
			// The mapping collection is fetched fresh on each call and its Add is invoked with
			// (source column index, destination column name).
			var columnMappings = (CollectionBase) Common.GetPropertyViaReflection(_wrapper, "ColumnMappings");

            columnMappings.GetType().InvokeMember
                ("Add",
                          BindingFlags.Instance | BindingFlags.InvokeMethod | BindingFlags.Public, 
                          null,
							columnMappings,
                          new Object[] { columnIndex, columnName });
        }

        public void Dispose()
        {
            if (_wrapper != null)
            {
                _wrapper.Dispose();
                // Clearing the field turns a second Dispose into a no-op.
                _wrapper = null;
            }
        }

        public Stream CreateNewBulkCopyBlob()
        {
            return (Stream)_blobConstructor.Invoke(new object[] { Connection });
        }

        public Stream CreateNewBulkCopyClob()
        {
            return (Stream)_clobConstructor.Invoke(new object[] { Connection });
        }

        public DbDataAdapter CreateNewNewDataAdapter(DbCommand cmd)
        {
            return (DbDataAdapter)_dataAdapterConstructor.Invoke(new object[] { cmd });
        }

        public void WriteToServer(IDataReader reader)
        {
            try
            {
                // Exceptions from a method invoked by reflection arrive wrapped in a
                // TargetInvocationException.
                _wrapper.GetType().InvokeMember("WriteToServer",
                                                BindingFlags.Instance | BindingFlags.InvokeMethod | BindingFlags.Public, null,
                                                _wrapper, new Object[] { reader });
            }
            catch (Exception ex)
            {
                // Rethrowing the inner exception hands callers the provider's own error instead of
                // the reflection wrapper.
                throw ex.InnerException;
            }
        }

		public int BatchSize
		{
			// These properties store nothing locally; each get and set is passed through to the
			// same-named property on the bulk-copy instance.
			get { return (int) Common.GetPropertyViaReflection(_wrapper, "BatchSize"); }
			set { Common.SetPropertyViaReflection(_wrapper, "BatchSize", value); }
		}

		public int BulkCopyTimeout
		{
			get { return (int)Common.GetPropertyViaReflection(_wrapper, "BulkCopyTimeout"); }
			set { Common.SetPropertyViaReflection(_wrapper, "BulkCopyTimeout", value); }
		}

		public DbConnection Connection
        {
            get { return _connection; }
        }

		public string DestinationPartitionName
		{
			get { return (string)Common.GetPropertyViaReflection(_wrapper, "DestinationPartitionName"); }
			set { Common.SetPropertyViaReflection(_wrapper, "DestinationPartitionName", value); }
		}
		public string DestinationTableName
		{
            get { return (string)Common.GetPropertyViaReflection(_wrapper, "DestinationTableName"); }
            set { Common.SetPropertyViaReflection(_wrapper, "DestinationTableName", value); }
		}
    }
}
