/*
 * For every row, computes one hash per output column from a chosen set of input columns.
 * SetupForExecute reads the null text, separator and padding flag. It turns each output column's
 * HashType and InputIDs properties into a HashOutputColumn holding buffer positions, and builds a
 * per-data-type reader table. ProcessBuffer renders each input value as text or bytes, joins the
 * values with the separator into a UTF-8 byte array, hashes the used bytes and writes the hex text
 * into the output column in the same buffer. Validate and ReinitializeMetaData keep a single input
 * whose read-only columns follow InputIDs.
 */
namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.Linq;
    using Microsoft.SqlServer.Dts.Pipeline;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;
    using ZENMEFEN.TaskFactory.DimensionMerge.SSISUtility;
    using ZENMEFEN.TaskFactory;
    using Encoding = System.Text.Encoding;

    /// <summary>
    /// This attribute allows us to set the custom component properties for SSIS and the icon to use for SSIS
    /// CurrentVersion is used when a NEW version of the component is being added to SSIS.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(
        DisplayName = Constants.DisplayName,
        ComponentType = ComponentType.Transform,
        Description = Constants.Description,
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.Hash.HashTransformUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        CurrentVersion = 1,
        IconResource = Constants.IconFile)]
    public class HashTransform : SingleInSingleOutBase
    {
        /// <summary>
        /// Filled once by CreateOutputColumnCollection during SetupForExecute, and walked in list
        /// order for every row in ProcessBuffer.
        /// </summary>
        private List<HashOutputColumn> _outputColumns = new List<HashOutputColumn>();
        private string _separatorCharacter = string.Empty;
        /// <summary>
        /// Text written in place of a null column value; with the default empty string a null adds
        /// no bytes, so only the separators mark its place.
        /// </summary>
        private string _nullCharacter = string.Empty;
        /// <summary>
        /// Incremented once for each row read in ProcessBuffer.
        /// </summary>
        private long _numberOfRowsProcessed;
        private bool _enablePadding;
        /// <summary>
        /// Copied from DebugMode at setup; when true, the property values, the input column details
        /// and each hashed string with its hash are sent as information events.
        /// </summary>
        private bool _debugMode;

        /// <summary>
        /// Maps each SSIS data type to a reader that returns the column's value as invariant text,
        /// or as raw bytes for DT_BYTES and DT_IMAGE; a type missing from the table makes the
        /// indexer in ProcessBuffer throw KeyNotFoundException.
        /// </summary>
        private Dictionary<DataType, Func<PipelineBuffer, int, object>> _lookupsDictionary;

        /// <summary>
        /// Fixed formats with six fractional-second digits, plus the zone offset for offset values;
        /// combined with InvariantCulture, the text, and so the hash, does not change with the
        /// machine's culture settings.
        /// </summary>
        private const string DateTimeFormat = "yyyy-MM-dd HH:mm:ss.ffffff";
        private const string DateTimeOffsetFormat = "yyyy-MM-dd HH:mm:ss.ffffff zzz";

        /// <summary>
        /// Caches the custom property values in fields before any rows arrive, so ProcessBuffer
        /// reads no properties per row; the output column list and the reader table must both exist
        /// before the first ProcessBuffer call.
        /// </summary>
        protected override void SetupForExecute()
        {
            _debugMode = DebugMode;
            _nullCharacter = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, Constants.NullValueCharacter, string.Empty);

            if (_debugMode)
            {
                FireInformationAgain = true;
                FireInformation(0, ComponentMetaData.Name,
                                string.Format(CultureInfo.InvariantCulture, "Null Character: {0}", _nullCharacter));
            }

            _separatorCharacter = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, Constants.SeparatorCharacter, string.Empty);

            if (_debugMode)
            {
                FireInformationAgain = true;
                FireInformation(0, ComponentMetaData.Name,
                                string.Format(CultureInfo.InvariantCulture, "Separator Character: {0}", _separatorCharacter));
            }

            _enablePadding = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, Constants.EnablePadding, false);

            if(_debugMode)
            {
                FireInformationAgain = true;
                FireInformation(0, ComponentMetaData.Name,
                                string.Format(CultureInfo.InvariantCulture, "Enable Padding Character: {0}", _enablePadding));
            }

            // Throws here if any output column lacks HashType or InputIDs, which stops execution
            // before any row is processed.
            CreateOutputColumnCollection();

            CreateBufferFunctionDictionary();
        }

        protected override string InitialName
        {
            get
            {
                return "TF Hash Transform";
            }
        }

        protected override string InitialDescription
        {
            get
            {
                return "The Hash Transform combines input data into a hash using a hashing algorithm.";
            }
        }

        /// <summary>
        /// Runs when the component is first added: error rows are not redirected, and the three
        /// custom properties get their defaults of empty null text, '|' as separator and padding
        /// off.
        /// </summary>
        protected override void SetupComponent()
        {
            base.SetupComponent();

            MainInput.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;
            MainOutput.ExclusionGroup = 0;

            CreateCustomProperty(Constants.NullValueCharacter,
                Constants.NullValueCharacterDescription, string.Empty);

            CreateCustomProperty(Constants.SeparatorCharacter,
                Constants.SeparatorCharacterDescription, "|");

            CreateCustomProperty(Constants.EnablePadding,
                Constants.EnablePaddingDescription, false);
        }

        /// <summary>
        /// Each reader is called only after IsNull has returned false, so none of them handles
        /// nulls itself. DT_IMAGE reads the whole blob by passing its full length, cast to int.
        /// </summary>
        private void CreateBufferFunctionDictionary()
        {
            _lookupsDictionary = new Dictionary<DataType, Func<PipelineBuffer, int, object>>
                {
                    { DataType.DT_BOOL, (buffer, index) => buffer.GetBoolean(index).ToString() },
                    { DataType.DT_BYTES, (buffer, index) => buffer.GetBytes(index) },
                    { DataType.DT_CY, (buffer, index) => buffer.GetDecimal(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_DBTIMESTAMPOFFSET, (buffer, index) => buffer.GetDateTimeOffset(index).ToString(DateTimeOffsetFormat, CultureInfo.InvariantCulture) },
                    { DataType.DT_DBDATE, (buffer, index) => buffer.GetDate(index).ToString(DateTimeFormat, CultureInfo.InvariantCulture) },
                    { DataType.DT_DBTIMESTAMP2, (buffer, index) => buffer.GetDateTime(index).ToString(DateTimeFormat, CultureInfo.InvariantCulture) },
                    { DataType.DT_DBTIME, (buffer, index) => buffer.GetTime(index).ToString() },
                    { DataType.DT_DBTIME2, (buffer, index) => buffer.GetTime(index).ToString() },
                    { DataType.DT_DATE, (buffer, index) => buffer.GetDateTime(index).ToString(DateTimeFormat, CultureInfo.InvariantCulture) },
                    { DataType.DT_DBTIMESTAMP, (buffer, index) => buffer.GetDateTime(index).ToString(DateTimeFormat, CultureInfo.InvariantCulture) },
                    { DataType.DT_DECIMAL, (buffer, index) => buffer.GetDecimal(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_FILETIME, (buffer, index) => buffer.GetDateTime(index).ToString(DateTimeFormat, CultureInfo.InvariantCulture) },
                    { DataType.DT_GUID, (buffer, index) => buffer.GetGuid(index).ToString() },
                    { DataType.DT_I1, (buffer, index) => buffer.GetSByte(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_I2, (buffer, index) => buffer.GetInt16(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_I4, (buffer, index) => buffer.GetInt32(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_I8, (buffer, index) => buffer.GetInt64(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_IMAGE, (buffer, index) => buffer.GetBlobData(index, 0, (int)buffer.GetBlobLength(index)) },
                    { DataType.DT_NUMERIC, (buffer, index) => buffer.GetDecimal(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_NTEXT, (buffer, index) => buffer.GetString(index).ToString() },
                    { DataType.DT_STR, (buffer, index) => buffer.GetString(index).ToString() },
                    { DataType.DT_TEXT, (buffer, index) => buffer.GetString(index).ToString() },
                    { DataType.DT_WSTR, (buffer, index) => buffer.GetString(index).ToString() },
                    { DataType.DT_R4, (buffer, index) => buffer.GetSingle(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_R8, (buffer, index) => buffer.GetDouble(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_UI1, (buffer, index) => buffer.GetByte(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_UI2, (buffer, index) => buffer.GetUInt16(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_UI4, (buffer, index) => buffer.GetUInt32(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_UI8, (buffer, index) => buffer.GetUInt64(index).ToString(CultureInfo.InvariantCulture) },
                    { DataType.DT_EMPTY, (buffer, index) => string.Empty },
                    { DataType.DT_NULL, (buffer, index) => string.Empty }
                };
        }

        /// <summary>
        /// For each output column, reads its hash type and input list, resolves every lineage ID to
        /// a buffer index, and records the inputs in input-list order, which is the order the
        /// values are concatenated and hashed.
        /// </summary>
        private void CreateOutputColumnCollection()
        {
            foreach (IDTSOutputColumn100 outputColumn in MainOutput.OutputColumnCollection)
            {
                // The property is stored as an int; when it is absent the None default comes back,
                // and None is rejected just below.
                Hasher.HashType hashType =
                    (Hasher.HashType)GetCustomPropertyValueInCollection(outputColumn.CustomPropertyCollection, Constants.OutputColumnHashType, (int)Hasher.HashType.None);

                if(hashType == Hasher.HashType.None)
                    throw new Exception("Missing property HashType from output column " + outputColumn.Name);

                string inputColumnIDs =
                    GetCustomPropertyValueInCollection(outputColumn.CustomPropertyCollection, Constants.OutputColumnInputIDs,
                                                       string.Empty);

                if(string.IsNullOrEmpty(inputColumnIDs))
                    throw new Exception("Missing property InputIDs from output column " + outputColumn.Name);

                // Looks up the output column in the input's buffer, because the hash is written
                // into the same buffer rows that are read; the value kept is a buffer index.
                int outputColumnLineageId = BufferManager.FindColumnByLineageID(
                    ComponentMetaData.InputCollection[0].Buffer,
                    outputColumn.LineageID);

                HashOutputColumn hashOutputColumn = new HashOutputColumn(
                    new Hasher(hashType), 
                    outputColumnLineageId);

                // Example: InputIDs "#12,#15" gives lineage IDs 12 and 15 once '#' is stripped; a
                // non-numeric entry makes Convert.ToInt32 throw FormatException.
                foreach(string id in inputColumnIDs.Split(','))
                {
                    int columnId = Convert.ToInt32(id.Replace("#", string.Empty));

                    int bufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, columnId);

                    IDTSInputColumn100 inputColumn =
                        ComponentMetaData.InputCollection[0].InputColumnCollection.
                            GetInputColumnByLineageID(columnId);

                   if(_debugMode)
                   {
                       FireInformationAgain = true;
                       FireInformation(
                           0,
                           ComponentMetaData.Name,
                           string.Format(
                               "Input column {0}. Lineage ID {1}. Length {2}. Data Type {3}.",
                               inputColumn.Name,
                               inputColumn.LineageID,
                               inputColumn.Length,
                               inputColumn.DataType));
                   }

                   hashOutputColumn.Add(new HashInputColumn(columnId, bufferIndex, inputColumn.DataType, inputColumn.Length));
                }

                _outputColumns.Add(hashOutputColumn);
            }
        }

        /// <summary>
        /// Empty overrides: no extra work is done per selected input column, on usage type, on
        /// input finalization or on version upgrade.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn,
            DTSUsageType usageType)
        {
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn,
            DTSUsageType usageType)
        {
        }

        protected override void FinalizeInput(int inputId)
        {
        }

        protected override void UpgradeComponent(int version)
        {
        }

        /// <summary>
        /// Treats any input count other than one as broken; invalid input column metadata returns
        /// VS_NEEDSNEWMETADATA, which leads the designer to call ReinitializeMetaData.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsHashTransformEnabled");

            bool cancel;

            if(ComponentMetaData.InputCollection.Count != 1)
            {
                ErrorSupport.FireErrorWithArgs(
                    -1073548540,
                    out cancel,
                    "Incorrect number of inputs. Only one is allowed");

                return DTSValidationStatus.VS_ISBROKEN;
            }

            if(!ComponentMetaData.AreInputColumnsValid)
            {
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            return DTSValidationStatus.VS_ISVALID;
        }

        protected override void ProcessBuffer(PipelineBuffer buffer)
        {
            // The final call marks end of rowset and may carry no rows to hash.
            if(buffer.EndOfRowset && buffer.RowCount == 0) return;

            // In each row, every output column gets its own byte array and write position, so the
            // hashes of different output columns never share bytes.
            while (buffer.NextRow())
            {
                _numberOfRowsProcessed++;

                foreach (HashOutputColumn hashOutputColumn in _outputColumns)
                {
                    int totalBytesWritten = 0;
                    // The array starts at 1000 bytes. It goes to ByteArray.Append by reference
                    // together with totalBytesWritten, so the helper can advance the position and
                    // replace the array. Only the first totalBytesWritten bytes are hashed, so
                    // leftover zero bytes never enter the hash.
                    byte[] outputBuffer = new byte[1000];
                    string outputForConsole = string.Empty;

                    for (int ii = 0; ii < hashOutputColumn.Count; ii++)
                    {
                        HashInputColumn hashInputColumn = hashOutputColumn[ii];
                        int bufferIndex = hashInputColumn.BufferIndex;
                        int length = hashInputColumn.Length;
                        // The type comes from the live buffer column, not from the
                        // HashInputColumn, and it selects both the reader and the
                        // bytes-versus-text branch.
                        DataType dataType = buffer.GetColumnInfo(bufferIndex).DataType;

                        // The separator goes before every value except the first. Example: values
                        // "x", null and 5 with separator '|' and empty null text give "x||5".
                        if (ii > 0)
                        {
                            if(_debugMode) outputForConsole += _separatorCharacter;

                            ByteArray.Append(ref outputBuffer, ref totalBytesWritten, _separatorCharacter, Encoding.UTF8);
                        }

                        if (!buffer.IsNull(bufferIndex))
                        {
                            object value = _lookupsDictionary[buffer.GetColumnInfo(bufferIndex).DataType].Invoke(buffer, bufferIndex);

                            // Binary values are appended as their raw bytes, not as text, and they
                            // are left out of the debug string.
                            if(dataType == DataType.DT_BYTES || dataType == DataType.DT_IMAGE)
                            {
                                ByteArray.Append(ref outputBuffer, ref totalBytesWritten, (byte[])value);
                            }
                            else
                            {
                                String valuesAsString = value.ToString();

                                if(dataType == DataType.DT_STR || dataType == DataType.DT_WSTR)
                                {
                                    // PadRight only lengthens: with a declared length of 5, "ab"
                                    // becomes "ab" plus three spaces, while a longer string stays
                                    // as it is. value is reassigned so the debug string shows the
                                    // padding.
                                    if(_enablePadding) value = valuesAsString = valuesAsString.PadRight(length);
                                }

                                ByteArray.Append(ref outputBuffer, ref totalBytesWritten, valuesAsString, Encoding.UTF8);

                                if (_debugMode) outputForConsole += value;
                            }
                        }
                        else
                        {
                            // A null still takes its slot between the separators, so each value
                            // keeps its position in the concatenation.
                            if (_debugMode) outputForConsole += _nullCharacter;

                            ByteArray.Append(ref outputBuffer, ref totalBytesWritten, _nullCharacter, Encoding.UTF8);
                        }
                    }

                    if (_debugMode) WriteDebugHash(outputForConsole, hashOutputColumn);

                    // The hasher computes the digest over the used bytes only and returns it as
                    // hex text, which is stored as a string in the output column's buffer slot.
                    buffer.SetString(hashOutputColumn.OutputColumnId, hashOutputColumn.CreateHash(outputBuffer, totalBytesWritten));
                }
            }
        }

        /// <summary>
        /// Re-encodes the console text to UTF-8, hashes value.Length bytes of it, then reports the
        /// text, the hash and the hasher's algorithm name.
        /// </summary>
        private void WriteDebugHash(string value, HashOutputColumn column)
        {
            byte[] outputStringToBytes = new byte[value.Length + 1];

            int nextEmptyCell = 0;

            ByteArray.Append(ref outputStringToBytes, ref nextEmptyCell, value, Encoding.UTF8);

            string hash = column.CreateHash(outputStringToBytes, value.Length);

            FireInformationAgain = true;
            
            FireInformation(0, ComponentMetaData.Name,
                            string.Format(
                                "Value being hashed: {0} into {2} using hashing method {1}", value,
                                column._hasher.ToString(), hash));
        }

        /// <summary>
        /// Clears every input column, then re-selects as read-only each lineage ID listed in any
        /// output column's InputIDs, so the input selection matches what the hashes read. An empty
        /// InputIDs splits into one empty entry, which Convert.ToInt32 rejects with
        /// FormatException.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            ComponentMetaData.InputCollection[0].InputColumnCollection.RemoveAll();

            foreach (IDTSOutputColumn100 outputColumn in ComponentMetaData.OutputCollection[0].OutputColumnCollection)
            {
                string inputIDs = GetCustomPropertyValueInCollection(outputColumn.CustomPropertyCollection, Constants.OutputColumnInputIDs, string.Empty);

                foreach (int id in 
                    inputIDs.Split(',').Select(id => Convert.ToInt32(id.Replace("#", string.Empty))))
                {
                    SetUsageType(
                        ComponentMetaData.InputCollection[0].ID,
                        ComponentMetaData.InputCollection[0].GetVirtualInput(),
                        id, DTSUsageType.UT_READONLY);
                }
            }
        }
    }
}
