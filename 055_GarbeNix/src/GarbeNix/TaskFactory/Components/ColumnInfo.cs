namespace GarbeNix.TaskFactory.Components
{
	/// <summary>
	///     Represents information about a column on the input or output of the source or destination respectively
	/// </summary>
	[System.Serializable]
	public class ColumnInfo
	{
		/// <summary>
		///     Creates an instance of an ColumnInfo
		/// </summary>
		/// <param name="id">The id of the column</param>
		/// <param name="name">The name of the column</param>
		/// <param name="bufferIndex">The index of the column in the buffer</param>
		/// <param name="dataType">The data type of the column</param>
		/// <param name="lineageId">The lineage id of the column</param>
		public ColumnInfo(int id, string name, int bufferIndex, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType dataType, int lineageId)
		{
			Id = id;
			Name = name;
			BufferIndex = bufferIndex;
			// The dictionary is created here so CustomProperties is never null on a new instance;
			// callers add entries without checking, and the private setter means no caller can
			// replace it.
			CustomProperties = new System.Collections.Generic.Dictionary<string, object>();
			DataType = dataType;
			LineageId = lineageId;
		}

		/// <summary>
		///     The id of the column
		/// </summary>
		/// <returns>
		///     The Int32 result of the id
		/// </returns>
		public int Id
		{
			get; private set;
		}

		/// <summary>
		///     The name of the column
		/// </summary>
		/// <returns>
		///     The name of the column
		/// </returns>
		public string Name
		{
			get; private set;
		}

		/// <summary>
		///     The index of the column in the buffer
		/// </summary>
		/// <returns>
		///     The Int32 result of the buffer index
		/// </returns>
		public int BufferIndex
		{
			// Fixed at construction, so if the buffer layout changes a new ColumnInfo has to be
			// built rather than this one updated.
			get; private set;
		}

		/// <summary>
		///     The datatype of the column
		/// </summary>
		/// <returns>
		///     The datatype of the column
		/// </returns>
		public Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType DataType
		{
			get; private set;
		}

		/// <summary>
		///     A dictionary of the custom properties of the column.
		/// </summary>
		/// <returns>
		///     A dictionary of the custom properties of the column.
		/// </returns>
		public System.Collections.Generic.IDictionary<string, object> CustomProperties
		{
			// Because the class is marked Serializable, every value stored here must itself be
			// serializable for an instance to serialize.
			get; private set;
		}

		/// <summary>
		///     The lineageId of the column.
		/// </summary>
		/// <returns>
		///     The Int32 result of the lineage id
		/// </returns>
		public int LineageId
		{
			get; private set;
		}

		/// <summary>
		///	The position of the column in the sort key order
		/// </summary>
		public int SortKeyPosition
		{
			// Unlike the other properties this one is publicly settable and the constructor never
			// assigns it, so it stays 0 until set after construction.
			get; set;
		}
	}
}
