using System;
using GarbeNix.Common.Sql.Attributes;

namespace GarbeNix.Common.Sql.Execution
{
    /// <summary>
    /// Enumeration of valid SQL Server transaction isolation levels.
    /// </summary>
    [Serializable]
    public enum TransactionIsolationLevel
    {
        /// <summary>
        /// Shared locks are held while the data is being read to avoid dirty reads, but the data can be changed before the end of the transaction, resulting in non-repeatable reads or phantom data.
        /// </summary>
        [Sql("READ COMMITTED")]
        ReadCommitted,

        /// <summary>
        /// No shared locks are issued and no exclusive locks are honored.
        /// </summary>
        [Sql("READ UNCOMMITTED")]
        ReadUncommitted,

        /// <summary>
        /// Locks are placed on all data that is used in a query, preventing other transactions from updating the data. Unlike <see cref="Serializable"/>, other transactions can insert new phantom rows to the result set within the transaction.
        /// </summary>
        [Sql("REPEATABLE READ")]
        RepeatableRead,

        /// <summary>
        /// A range lock is placed on the DataSet, preventing other users from updating or inserting rows into the dataset until the transaction is complete.
        /// </summary>
        [Sql("SERIALIZABLE")]
        Serializable,

        /// <summary>
        /// Data can be read but not modified during the transaction. Transactions can update previously-committed data.
        /// </summary>
        [Sql("SNAPSHOT")]
        Snapshot
    }
}
