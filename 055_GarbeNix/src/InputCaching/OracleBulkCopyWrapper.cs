using System;
using System.IO;
using System.Data;
using System.Collections;
using System.Reflection;
using System.Data.Common;
using GarbeNix.TaskFactory;

namespace InputCaching
{
	/// <summary>
	/// Reaches the Oracle bulk loader through reflection, so there is no compile-time reference to
	/// the Oracle assembly. The types are looked up in the same assembly as the connection object's
	/// type.
	/// </summary>
	internal class OracleBulkCopyWrapper : IDisposable
	{
		private ConstructorInfo OracleBlobConstructor;
		private ConstructorInfo OracleClobConstructor;
		private ConstructorInfo OracleDataAdapterConstructor;

		private System.Data.Common.DbConnection _conn;
		private IDisposable oracleBulkCopy;

		public OracleBulkCopyWrapper(System.Data.Common.DbConnection conn)
		{
			_conn = conn;
			
			try
			{
				//Reflect appropriate classes
				ConstructorInfo bulkCopyConstructor = Type.GetType("Oracle.DataAccess.Client.OracleBulkCopy, " + conn.GetType().Assembly.FullName).GetConstructor(new Type[] { conn.GetType() });
				if (bulkCopyConstructor == null)
				{
					throw new Exception("Invalid connection manager type. Connection manager must support OracleBulkCopy class");
				}
				oracleBulkCopy = (IDisposable) bulkCopyConstructor.Invoke(new object[] { conn });
				// The CLOB, BLOB and data adapter constructors may be null if no matching
				// signature is found. That only fails later, when the Create methods call them.
				OracleClobConstructor = Type.GetType("Oracle.DataAccess.Types.OracleClob, " + conn.GetType().Assembly.FullName).GetConstructor(new Type[] { conn.GetType() });
				OracleBlobConstructor = Type.GetType("Oracle.DataAccess.Types.OracleBlob, " + conn.GetType().Assembly.FullName).GetConstructor(new Type[] { conn.GetType() });
				Type OracleCommandType = Type.GetType("Oracle.DataAccess.Client.OracleCommand, " + conn.GetType().Assembly.FullName);
				OracleDataAdapterConstructor = Type.GetType("Oracle.DataAccess.Client.OracleDataAdapter, " + conn.GetType().Assembly.FullName).GetConstructor(new Type[] { OracleCommandType });
			}
			catch(Exception ex)
			{
				throw new Exception("Cannot initialize oracle bulk copy support. You must have an Oracle.DataAccess.Client assembly registered in the GAC.", ex);
			}
		}
		
		/// <summary>
		/// Adds a column mapping to the internal copyObject
		/// </summary>
		/// <param name="sourceColumnIndex"></param>
		/// <param name="destinationColumn"></param>
		public void AddColumnMapping(int sourceColumnIndex, string destinationColumn)
		{
			// ColumnMappings is cast to CollectionBase, so the provider's mapping collection has
			// to derive from it.
			CollectionBase colMappings = (CollectionBase) Common.GetPropertyViaReflection(oracleBulkCopy, "ColumnMappings");
			colMappings.GetType().InvokeMember("Add", 
				BindingFlags.Instance | BindingFlags.Public | BindingFlags.InvokeMethod, 
				null, 
				colMappings,
				new object[] { sourceColumnIndex, destinationColumn });
		}

		/// <summary>
		/// Creates a new OracleCLob object (reflected in)
		/// </summary>
		/// <returns></returns>
		public System.IO.Stream  CreateClob()
		{
			return (System.IO.Stream) OracleClobConstructor.Invoke(new object[] { this.Connection });
		}
		
		/// <summary>
		/// Creates a new OracleBLob object (reflected in)
		/// </summary>
		/// <returns></returns>
		public System.IO.Stream  CreateBlob()
		{
			return (System.IO.Stream) OracleBlobConstructor.Invoke(new object[] { this.Connection });
		}
		
		/// <summary>
		/// Creates a new OracleDataAdapter (reflected in)
		/// </summary>
		/// <param name="command"></param>
		/// <returns></returns>
		public System.Data.Common.DbDataAdapter CreateDataAdapter(System.Data.Common.DbCommand command)
		{
			return (System.Data.Common.DbDataAdapter) OracleDataAdapterConstructor.Invoke(new object[] { command });
		}
		
		/// <summary>
		/// Writes the datareader to the given server (reflected in)
		/// </summary>
		/// <param name="dr"></param>
		public void WriteToServer(IDataReader dr)
		{			
			try
			{
				 // Reflection wraps a failure in TargetInvocationException, so its inner exception
				 // is rethrown. This resets the stack trace. A failure with no inner exception
				 // would throw a null instead.
				 object retVal = this.oracleBulkCopy.GetType().InvokeMember("WriteToServer", 
					BindingFlags.Instance | BindingFlags.Public | BindingFlags.InvokeMethod, 
					null, 
					this.oracleBulkCopy,
					new object[] { dr });
	           }
			catch(Exception ex)
			{
				throw ex.InnerException;
			}
		}
          

		/// <summary>
		/// BatchSize for oracle bulk copy.
		/// </summary>
		public int BatchSize
		{
			get
			{
				return (int) Common.GetPropertyViaReflection(this.oracleBulkCopy, "BatchSize");
			}
			set
			{
				Common.SetPropertyViaReflection(this.oracleBulkCopy, "BatchSize", value);
			}
		}
		
		/// <summary>
		/// The timeout for the bulk copy.
		/// </summary>
		public int  BulkCopyTimeout
		{
			get { return (int) Common.GetPropertyViaReflection(this.oracleBulkCopy, "BulkCopyTimeout");}
			set { Common.SetPropertyViaReflection(this.oracleBulkCopy, "BulkCopyTimeout", value);}
		}

		/// <summary>
		/// The connection for the oracle bulk copy
		/// </summary>
		public System.Data.Common.DbConnection Connection
		{
			get { return this._conn;}
		}
		
		/// <summary>
		/// DestinationPartitionName for the oracle bulk copy
		/// </summary>
		public string  DestinationPartitionName
		{
			get { return (string) Common.GetPropertyViaReflection(this.oracleBulkCopy, "DestinationPartitionName");}
			set { Common.SetPropertyViaReflection(this.oracleBulkCopy, "DestinationPartitionName", value);}
		}

		/// <summary>
		/// DestinationTableName for the oracle bulk copy
		/// </summary>
		public string DestinationTableName
		{
			get { return (string) Common.GetPropertyViaReflection(this.oracleBulkCopy, "DestinationTableName");}
			set { Common.SetPropertyViaReflection(this.oracleBulkCopy, "DestinationTableName", value);}
		}

		#region IDisposable Members

		/// <summary>
		/// Dispose of the reflected BulkCopyObject
		/// </summary>
		public void Dispose()
		{
			// Setting the field to null makes repeated Dispose calls harmless. The connection is
			// not disposed here, because the caller owns it.
			if (oracleBulkCopy != null)
			{
				oracleBulkCopy.Dispose();
				oracleBulkCopy = null;
			}
		}

		#endregion
	}
}
