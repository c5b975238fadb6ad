using System;

using C = Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{

  /// <summary>
  /// Class SqlServerPipelineBulkCopyMapping
  /// </summary>
  public class SqlServerPipelineBulkCopyMapping
  {

    /// <summary>
    /// Initializes a new instance of the <see cref="SqlServerPipelineBulkCopyMapping"/> class.
    /// </summary>
    /// <param name="id">The identifier.</param>
    /// <param name="name">The name.</param>
    /// <param name="mappedTo">The mapped to.</param>
    /// <param name="bufferIndex">Index of the buffer.</param>
    /// <param name="dataType">Type of the data.</param>
    /// <param name="dataRecordType">Type of the data record.</param>
    /// <param name="isType64Bit">if set to <c>true</c> [is type64 bit].</param>
    /// <param name="lineageId">The lineage id.</param>
    /// <param name="identificationString">The identification string.</param>
    public SqlServerPipelineBulkCopyMapping(int id, string name, string mappedTo,
                                            int bufferIndex,
                                            C.DataType dataType,
                                            Type dataRecordType,

                                            bool isType64Bit,
                                            int lineageId,
                                            string identificationString)
    {
      // Every value is stored as given without checks, and all setters are private, so a mapping
      // is never changed after it is built.
      Id = id;
      Name = name;
      MappedTo = mappedTo;
      BufferIndex = bufferIndex;
      DataType = dataType;
      // IsType64Bit and DataRecordType are copied into parallel arrays by the bulk-copy reader.
      // DataRecordType becomes the value that the reader's GetFieldType returns.
      IsType64Bit = isType64Bit;
      DataRecordType = dataRecordType;
      LineageId = lineageId;
      // IdentificationString is stored per column by the reader, beside its name.
      IdentificationString = identificationString;
    }

    /// <summary>
    /// Gets the identifier.
    /// </summary>
    /// <value>The identifier.</value>
    public int Id { get; private set; }

    /// <summary>
    /// Gets the name.
    /// </summary>
    /// <value>The name.</value>
    public string Name { get; private set; }

    /// <summary>
    /// Gets the index of the buffer.
    /// </summary>
    /// <value>The index of the buffer.</value>
    public int BufferIndex { get; private set; }

    /// <summary>
    /// Gets the type of the data.
    /// </summary>
    /// <value>The type of the data.</value>
    public C.DataType DataType { get; private set; }

    /// <summary>
    /// Gets the type of the data record.
    /// </summary>
    /// <value>The type of the data record.</value>
    public Type DataRecordType { get; private set; }

    /// <summary>
    /// Gets a value indicating whether this instance is type64 bit.
    /// </summary>
    /// <value><c>true</c> if this instance is type64 bit; otherwise, <c>false</c>.</value>
    public bool IsType64Bit { get; private set; }

    /// <summary>
    /// Gets the lineage id.
    /// </summary>
    /// <value>The lineage id.</value>
    public int LineageId { get; private set; }

    /// <summary>
    /// Gets the identification string.
    /// </summary>
    /// <value>The identification string.</value>
    public string IdentificationString { get; private set; }

    /// <summary>
    /// Gets the mapped to.
    /// </summary>
    /// <value>The mapped to.</value>
    public string MappedTo { get; private set; }
  }
}
