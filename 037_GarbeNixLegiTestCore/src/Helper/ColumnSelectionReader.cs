using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace GarbeNix.LegiTest.Core.Helper
{
    ///<summary>
    ///A <see cref="System.Data.IDataReader"/> implementation that provides the ability to exclude specific columns.
    ///</summary>
    ///<seealso cref="System.Data.IDataReader"/>
    ///<seealso cref="System.IDisposable"/>
    public class ColumnSelectionReader : IDataReader
    {
        private readonly IDataReader innerReader;
        /// <summary>
        /// Ordinals of the inner reader that stay visible, in inner order; position i here is
        /// outward ordinal i, e.g. excluding column 1 of four gives [0, 2, 3].
        /// </summary>
        private readonly List<int> includedFieldIdx;
        private readonly Func<string, Boolean> shouldExcludePredicate;
        private bool _disposed;

        ///<summary>
        ///Initializes a new instance.
        ///</summary>
        ///<remarks>
        ///<paramref name="excludedColumns"/> is a comma separated string of column names; a column is excluded when its whole name matches one of them, ignoring case.
        /// <para>For example: <c>"col1,col2"</c> would exclude the columns named "<c>col1</c>" and "<c>col2</c>".</para>
        /// </remarks>
        ///<param name="innerReader">The inner <see cref="System.Data.IDataReader"/>.</param>
        ///<param name="excludedColumns">The excluded columns.</param>
        ///<exception cref="System.ArgumentNullException">If <paramref name="innerReader"/> is <c>null</c> or <paramref name="excludedColumns"/> is <c>null</c> or empty.</exception>
        public ColumnSelectionReader(IDataReader innerReader, string excludedColumns)
        {
            if ((null == innerReader)) throw new ArgumentNullException("innerReader");
            if ((String.IsNullOrEmpty(excludedColumns))) throw new ArgumentNullException("excludedColumns");

            this.innerReader = innerReader;
            this.includedFieldIdx = new List<int>();

            this.shouldExcludePredicate = CreateExclusionPredicate(excludedColumns);
            // The field list is built here from the inner reader's current result set; a later
            // NextResult rebuilds this mapping.
            MapIncludedFields();
        }

        private void MapIncludedFields()
        {
            this.includedFieldIdx.Clear();
            for (var index = 0; index < this.innerReader.FieldCount; index++)
            {
                var columnName = this.innerReader.GetName(index);
                if (false == shouldExcludePredicate(columnName))
                {
                    this.includedFieldIdx.Add(index);
                }
            }
        }

        ///<summary>
        ///Creates an exclusion predicate function from the <paramref name="excludedColumns"/> string, which should be comma separated.
        ///</summary>
        ///<remarks>
        ///A column name is excluded when it matches one of the comma separated names as a whole, ignoring case.
        ///If <paramref name="excludedColumns"/> is <c>null</c> or empty, no column is excluded.
        /// </remarks>
        /// <param name="excludedColumns">The excluded columns.</param>
        /// <returns>A <see cref="System.Func{T,TResult}"/> where <c>T</c> is <see cref="System.String"/> and <c>TResult</c> is <see cref="System.Boolean"/>.</returns>
        public static Func<String, Boolean> CreateExclusionPredicate(String excludedColumns)
        {
            if ((String.IsNullOrEmpty(excludedColumns))) return c => false;
            // Commas are wrapped around both the list and the name so only whole names match: with
            // "col1,col2", "col" looks for ",col," and does not match, while "COL2" matches
            // ",col2,".
            String excludeColumnsNode = ("," + excludedColumns + ",");
            // Spaces are not trimmed, so "col1, col2" excludes " col2" but not "col2".
            return x => excludeColumnsNode.IndexOf("," + x + ",", StringComparison.OrdinalIgnoreCase) >= 0;
        }

        public string GetName(int i) { return this.innerReader.GetName(this.includedFieldIdx[i]); }

        public string GetDataTypeName(int i) { return this.innerReader.GetDataTypeName(this.includedFieldIdx[i]); }

        public Type GetFieldType(int i) { return this.innerReader.GetFieldType(this.includedFieldIdx[i]); }

        public object GetValue(int i) { return this.innerReader.GetValue(this.includedFieldIdx[i]); }

        public int GetValues(object[] values)
        {
            if (values == null) throw new ArgumentNullException("values");
            // Copies at most as many values as the caller's array holds, and returns that count.
            int size = Math.Min(this.includedFieldIdx.Count, values.Length);
            for (int index = 0; index < size; index++)
            {
                values[index] = this.innerReader[this.includedFieldIdx[index]];
            }
            return size;
        }

        /// <summary>
        /// Returns -1 when the named column exists but is excluded, because IndexOf finds no such
        /// inner ordinal.
        /// </summary>
        public int GetOrdinal(string name)
        {
            int fieldIdx = this.innerReader.GetOrdinal(name);
            return this.includedFieldIdx.IndexOf(fieldIdx);
        }

        public bool GetBoolean(int i) { return this.innerReader.GetBoolean(this.includedFieldIdx[i]); }

        public byte GetByte(int i) { return this.innerReader.GetByte(this.includedFieldIdx[i]); }

        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            return this.innerReader.GetBytes(this.includedFieldIdx[i], fieldOffset, buffer, bufferoffset, length);
        }

        public char GetChar(int i) { return this.innerReader.GetChar(this.includedFieldIdx[i]); }

        public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
        {
            return this.innerReader.GetChars(this.includedFieldIdx[i], fieldoffset, buffer, bufferoffset, length);
        }

        public Guid GetGuid(int i) { return this.innerReader.GetGuid(this.includedFieldIdx[i]); }

        public short GetInt16(int i) { return this.innerReader.GetInt16(this.includedFieldIdx[i]); }

        public int GetInt32(int i) { return this.innerReader.GetInt32(this.includedFieldIdx[i]); }

        public long GetInt64(int i) { return this.innerReader.GetInt64(this.includedFieldIdx[i]); }

        public float GetFloat(int i) { return this.innerReader.GetFloat(this.includedFieldIdx[i]); }

        public double GetDouble(int i) { return this.innerReader.GetDouble(this.includedFieldIdx[i]); }

        public string GetString(int i) { return this.innerReader.GetString(this.includedFieldIdx[i]); }

        public decimal GetDecimal(int i) { return this.innerReader.GetDecimal(this.includedFieldIdx[i]); }

        public DateTime GetDateTime(int i) { return this.innerReader.GetDateTime(this.includedFieldIdx[i]); }

        public IDataReader GetData(int i) { return this.innerReader.GetData(this.includedFieldIdx[i]); }

        public bool IsDBNull(int i) { return this.innerReader.IsDBNull(this.includedFieldIdx[i]); }

        public int FieldCount { get { return includedFieldIdx.Count; } }

        public object this[int i] { get { return this.innerReader[this.includedFieldIdx[i]]; } }

        /// <summary>
        /// Name lookup goes straight to the inner reader, so an excluded column can still be read
        /// by name.
        /// </summary>
        public object this[string name] { get { return this.innerReader[name]; } }

        public void Close() { this.innerReader.Close(); }

        /// <summary>
        /// The schema table comes from the inner reader, limited to the included columns.
        /// </summary>
        public DataTable GetSchemaTable()
        {
            DataTable schema = this.innerReader.GetSchemaTable();
            if (schema == null) return null;
            DataTable result = schema.Clone();
            for (int i = 0; i < this.includedFieldIdx.Count; i++)
            {
                result.ImportRow(schema.Rows[this.includedFieldIdx[i]]);
                if (result.Columns.Contains("ColumnOrdinal")) result.Rows[i]["ColumnOrdinal"] = i;
            }
            return result;
        }

        public bool NextResult()
        {
            bool hasResult = this.innerReader.NextResult();
            if (hasResult) MapIncludedFields();
            return hasResult;
        }

        public bool Read() { return this.innerReader.Read(); }

        public int Depth { get { return this.innerReader.Depth; } }

        public bool IsClosed { get { return this.innerReader.IsClosed; } }

        public int RecordsAffected { get { return this.innerReader.RecordsAffected; } }

#region IDisposable Support

        ///<summary>
        ///Finalizes an instance of the <see cref="ColumnSelectionReader"/> class.
        ///</summary>
        ~ColumnSelectionReader() { Dispose(false); }

        ///<summary>
        ///Releases underlying resources.
        ///</summary>
        ///<remarks>
        ///<list type="">
        ///<item><description>Override to apply further disposal on derived objects.</description></item>
        ///<item><description>Calls <see cref="System.GC.SuppressFinalize(object)"/> so do not call on derived objects.</description></item>
        ///</list>
        ///</remarks>
        ///<seealso cref="System.IDisposable"/>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ///<summary>
        ///Handles the actual disposal of underlying unmanaged resources.
        ///</summary>
        ///<param name="disposing"><c>true</c> to dispose <c>ALL</c> underlying disposable object references; else otherwise <em>(no-op)</em>.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (_disposed) return;
            if (disposing)
            {
                // Disposing this wrapper also disposes the inner reader, so the caller must not
                // use that reader afterwards.
                this.innerReader.Dispose();
            }
            this._disposed = true;
        }
#endregion
    }
}
