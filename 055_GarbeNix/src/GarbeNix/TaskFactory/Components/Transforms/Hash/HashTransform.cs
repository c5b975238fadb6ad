/*
 * Computes one hash string per configured output column for each row of a single input, by joining
 * chosen input values into UTF-8 bytes and hashing them. At execution setup the component reads
 * its null replacement, separator and padding settings. SetHashes then builds a HashOutputColumn
 * for each output column from its HashType and InputIDs properties, and SetupValueRetriever fills
 * a per-type converter map; ProcessBuffer needs both before the first buffer arrives. Each row's
 * values are taken in listed order, joined with the separator, and the hash is written back into
 * the same buffer row. Validate and ReinitializeMetaData keep the input columns in step with the
 * lineage IDs that the output columns reference.
 */
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using NodaTime;
using ZENMEFEN.TaskFactory.DimensionMerge.SSISUtility;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Text;

namespace GarbeNix.TaskFactory.Components.Transforms.Hash
{
    /// <summary>
    /// Registers the class as a pipeline transform and links it to its icon resource and a separate
    /// UI type, which SSIS loads by the assembly-qualified name given here.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(DisplayName = "TF Hash Transform"
                          , ComponentType = ComponentType.Transform
                          , Description = "The Hash Transform combines input data into a hash using a hashing algorithm."
                          , CurrentVersion = 1
                          , IconResource = "GarbeNix.TaskFactory.Components.Resources.HashTransform.ico"
                          , UITypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.Hash.HashTransformUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
        )]
    public class HashTransform : SingleInSingleOutBase
    {
        #region Variables
        /// <summary>
        /// Incremented once per row that ProcessBuffer reads, across all buffers of one execution.
        /// </summary>
        private long _rowCount;
        /// <summary>
        /// When true, DT_STR and DT_WSTR values are right-padded with spaces to their column length
        /// before hashing.
        /// </summary>
        private bool enablePadding;
        private bool _debugMode;
        /// <summary>
        /// Maps each SSIS data type to a function that reads the current row's value as a string,
        /// or as a byte array for DT_BYTES and DT_IMAGE.
        /// </summary>
        private Dictionary<DataType, Func<PipelineBuffer, int, object>> ValueRetriever;
        /// <summary>
        /// One entry per output column, in output column order, each holding its hasher, its buffer
        /// index and its ordered input columns.
        /// </summary>
        private List<HashOutputColumn> hashOutputColumn = new List<HashOutputColumn>();
        /// <summary>
        /// Written between consecutive input values, so N input columns give N-1 separators even
        /// when some values are null.
        /// </summary>
        private string separator = string.Empty;
        /// <summary>
        /// Stands in for a null value; with the empty default a null adds no bytes, but its
        /// separators are still written.
        /// </summary>
        private string nullValue = string.Empty;
        /// <summary>
        /// Fixed year, month, day, 24-hour time and six fractional-second digits, used with the
        /// invariant culture so the text does not depend on machine settings.
        /// </summary>
        private const string CompleateISO8601Date = @"yyyy-MM-dd HH:mm:ss.ffffff";
        /// <summary>
        /// Same layout with the offset appended, e.g. " +02:00", so equal local times in different
        /// offsets hash differently.
        /// </summary>
        private const string CompleateISO8601DateWTimeZone = @"yyyy-MM-dd HH:mm:ss.ffffff zzz";
        #endregion
        #region Base Properties
        /// <summary>
        /// Name and description shown for a new instance; they repeat the values in the attribute
        /// above.
        /// </summary>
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
        #endregion
        /// <summary>
        /// Reads the three custom properties into fields, then builds the hash column list and the
        /// converter map; ProcessBuffer relies on all of them being set first.
        /// </summary>
        protected override void SetupForExecute()
        {
            _debugMode = this.DebugMode;
            nullValue = GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Null Value Character", string.Empty);
            if (_debugMode)
            {
                // Set before each information event, so every debug message is raised.
                FireInformationAgain = true;
                FireInformation(0, ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Null Character: {0}", nullValue));
            }


            separator = GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Separator Character", string.Empty);
            if (_debugMode)
            {
                FireInformationAgain = true;
                FireInformation(0, ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Separator Character: {0}", separator));
            }

            enablePadding = GetCustomPropertyValueInCollection<bool>(ComponentMetaData.CustomPropertyCollection, "Enable Padding", false);
            if (_debugMode)
            {
                FireInformationAgain = true;
                FireInformation(0, ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture, "Enable Padding Character: {0}", enablePadding));
            }

            // Throws when any output column lacks HashType or InputIDs, which stops execution
            // before rows are read.
            SetHashes();
            SetupValueRetriever();

        }

        /// <summary>
        /// Runs when the component is first created: it sets up the base input and output and adds
        /// the three custom properties that SetupForExecute later reads.
        /// </summary>
        protected override void SetupComponent()
        {
            base.SetupComponent();

            // The input has no error output, so failing rows cannot be redirected by this
            // component.
            MainInput.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;
            // Exclusion group 0 means every row goes to the single output rather than being split
            // among outputs.
            MainOutput.ExclusionGroup = 0;

            IDTSCustomProperty100 prop;
            this.CreateCustomProperty<string>("Null Value Character", "Will replace null values with a value so the concatenation of values with a null doesn't result in a null value.", string.Empty, string.Empty, true);
            // A pipe is the separator's initial value; an empty string would join values with
            // nothing between them.
            this.CreateCustomProperty<string>("Separator Character", "Defines what character will be used to concatenate values together.", "|", string.Empty, true);
            this.CreateCustomProperty<bool>("Enable Padding", "Will add space padding to DT_STR and DT_WSTR.", false, string.Empty, true);
        }
        /// <summary>
        /// Called on every SetupForExecute, so the map is rebuilt for each execution. Numbers use
        /// the invariant culture, so for example a decimal 1.5 becomes "1.5" and never "1,5".
        /// DT_BOOL gives "True" or "False", GUIDs use the default hyphenated form, and times use
        /// TimeSpan's default text. DT_EMPTY and DT_NULL give an empty string. A column type that
        /// has no entry here makes the dictionary lookup in ProcessBuffer throw a
        /// KeyNotFoundException.
        /// </summary>
        private void SetupValueRetriever()
        {
            ValueRetriever = new Dictionary<DataType, Func<PipelineBuffer, int, object>>()
            {
                { DataType.DT_BOOL, (boundBuffer, bufferColumnIndex)=> { return boundBuffer.GetBoolean(bufferColumnIndex).ToString(); } },
                { DataType.DT_BYTES, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetBytes(bufferColumnIndex); } },
                { DataType.DT_CY, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetDecimal(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_DBTIMESTAMPOFFSET, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetDateTimeOffset(bufferColumnIndex).ToString(CompleateISO8601DateWTimeZone, CultureInfo.InvariantCulture); } },
                { DataType.DT_DBDATE, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetDate(bufferColumnIndex).ToString(CompleateISO8601Date, CultureInfo.InvariantCulture); } },
                { DataType.DT_DBTIMESTAMP2, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetDateTime(bufferColumnIndex).ToString(CompleateISO8601Date, CultureInfo.InvariantCulture); } },
                { DataType.DT_DBTIME, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetTime(bufferColumnIndex).ToString(); } },
                { DataType.DT_DBTIME2, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetTime(bufferColumnIndex).ToString(); } },
                { DataType.DT_DATE, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetDateTime(bufferColumnIndex).ToString(CompleateISO8601Date, CultureInfo.InvariantCulture); } },
                { DataType.DT_DBTIMESTAMP, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetDateTime(bufferColumnIndex).ToString(CompleateISO8601Date, CultureInfo.InvariantCulture); } },
                { DataType.DT_DECIMAL, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetDecimal(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_FILETIME, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetDateTime(bufferColumnIndex).ToString(CompleateISO8601Date, CultureInfo.InvariantCulture); } },
                { DataType.DT_GUID, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetGuid(bufferColumnIndex).ToString(); } },
                { DataType.DT_I1, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetSByte(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_I2, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetInt16(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_I4, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetInt32(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_I8, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetInt64(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_IMAGE, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetBlobData(bufferColumnIndex, 0, (int)boundBuffer.GetBlobLength(bufferColumnIndex)); } },
                { DataType.DT_NUMERIC, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetDecimal(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_NTEXT, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetString(bufferColumnIndex).ToString(); } },
                { DataType.DT_TEXT, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetString(bufferColumnIndex).ToString(); } },
                { DataType.DT_STR, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetString(bufferColumnIndex).ToString(); } },
                { DataType.DT_WSTR, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetString(bufferColumnIndex).ToString(); } },
                { DataType.DT_R4, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetSingle(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_R8, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetDouble(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_UI1, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetByte(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_UI2, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetUInt16(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_UI4, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetUInt32(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_UI8, (boundBuffer,bufferColumnIndex) => {return boundBuffer.GetUInt64(bufferColumnIndex).ToString(CultureInfo.InvariantCulture); } },
                { DataType.DT_EMPTY, (boundBuffer,bufferColumnIndex) => { return string.Empty; } },
                { DataType.DT_NULL, (boundBuffer,bufferColumnIndex) => { return string.Empty; } },

            };
        }
        /// <summary>
        /// For each output column, reads its hash type and its comma-separated list of input
        /// lineage IDs, resolves both to buffer indexes and stores the result in hashOutputColumn.
        /// </summary>
        private void SetHashes()
        {
            foreach (IDTSOutputColumn100 column in MainOutput.OutputColumnCollection)
            {
                // HashType is stored as an int; 0, the enum's default, is read as the property
                // being absent.
                Hasher.HashType type = (Hasher.HashType)GetCustomPropertyValueInCollection<int>(column.CustomPropertyCollection, "HashType", 0);
                if (type == default(Hasher.HashType))
                {
                    throw new Exception("Missing property HashType from output column " + column.Name);
                }

                string inputIDs = GetCustomPropertyValueInCollection<string>(column.CustomPropertyCollection, "InputIDs", String.Empty);
                if (String.IsNullOrEmpty(inputIDs))
                {
                    throw new Exception("Missing property InputIDs from output column " + column.Name);
                }
                // The output column is looked up in the input's buffer, so ProcessBuffer writes
                // the hash into the same rows it reads.
                int bufferColumnIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, column.LineageID);
                HashOutputColumn hoc = new HashOutputColumn(new Hasher(type), bufferColumnIndex);

                // The listed order fixes the order in which values are joined, so reordering
                // InputIDs changes every hash.
                foreach (var inputID in inputIDs.Split(','))
                {
                    // Entries may carry a '#' prefix, e.g. "#12,#15" gives lineage IDs 12 and 15;
                    // a non-numeric entry makes Convert.ToInt32 throw a FormatException.
                    int lineageID = Convert.ToInt32(inputID.Replace("#", string.Empty));
                    int bci = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, lineageID);
                    var input = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(lineageID);
                    if (_debugMode)
                    {
                        FireInformationAgain = true;
                        FireInformation(0, ComponentMetaData.Name, string.Format("Input column {0}. Lineage ID {1}. Length {2}. Data Type {3}.", input.Name, input.LineageID, input.Length, input.DataType));
                    }
                    // Keeps the input's declared length, which ProcessBuffer uses as the padding
                    // width.
                    hoc.Add(new HashInputColumn(lineageID, bci, input.DataType, input.Length));
                }
                hashOutputColumn.Add(hoc);
            }
        }

        /// <summary>
        /// Overrides with an empty body and no base call, so nothing extra happens when an input
        /// column is added.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {

        }

        /// <summary>
        /// Empty override: any usage type chosen for a virtual input column is accepted without a
        /// check here.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Empty override: no work is done when an input finishes.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
        }

        /// <summary>
        /// Empty override: metadata from any earlier component version is left as it is.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {

        }
        /// <summary>
        /// Runs the license check first, then rejects any count of inputs other than one, then asks
        /// for new metadata when input columns no longer match upstream.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsHashTransformEnabled");
            bool cancel = false;
            if (ComponentMetaData.InputCollection.Count != 1)
            {
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Incorrect number of inputs. Only one is allowed");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!ComponentMetaData.AreInputColumnsValid)
            {
                // This status leads the designer to call ReinitializeMetaData, which rebuilds the
                // input columns from InputIDs.
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            return DTSValidationStatus.VS_ISVALID;
        }
        protected override void ProcessBuffer(PipelineBuffer buffer)
        {
            // An end-of-rowset buffer that holds no rows is skipped.
            if (buffer.EndOfRowset && buffer.RowCount == 0)
            {
                return;
            }
            // Every row of the buffer is processed; no row is skipped or redirected.
            while (buffer.NextRow())
            {
                _rowCount++;
                foreach (HashOutputColumn oc in hashOutputColumn)
                {
                    int count = 0;
                    // A fresh array for each output column and row, so no bytes from another hash
                    // leak in; Append takes it by ref and may replace it, and count tracks the
                    // number of bytes written.
                    byte[] bytesToHash = new byte[1000];
                    string valueBeingHashed = string.Empty;
                    for (int i = 0; i < oc.Count; i++)
                    {
                        HashInputColumn ic = oc[i];
                        int bufferColumnIndex = ic.BufferIndex;
                        // Despite its name, this holds the input column's declared length and is
                        // used only as the padding width.
                        var expectedCollationName = ic.Length;
                        BufferColumn info = buffer.GetColumnInfo(bufferColumnIndex);
                        DataType currentColumnsDatatype = info.DataType;
                        //Check to see if we need to add a separator character in the input.
                        if (i > 0)
                        {

                            if (_debugMode)
                            {
                                valueBeingHashed = valueBeingHashed + separator;
                            }

                            // Example with separator "|", null replacement "" and values "ab",
                            // null and 5: the hashed text is "ab||5".
                            ByteArray.Append(ref bytesToHash, ref count, separator, System.Text.Encoding.UTF8);
                        }
                        if (!buffer.IsNull(bufferColumnIndex))
                        {
                            // The converter is chosen by the buffer column's actual type, not by
                            // the type stored when SetHashes ran.
                            object value = ValueRetriever[info.DataType](buffer, bufferColumnIndex);
                            if (currentColumnsDatatype == DataType.DT_IMAGE || currentColumnsDatatype == DataType.DT_BYTES)
                            {
                                // Binary columns are appended as raw bytes, not as text, so they
                                // do not go through UTF-8 encoding.
                                ByteArray.Append(ref bytesToHash, ref count, (System.Byte[])value);
                            }
                            else
                            {
                                switch (currentColumnsDatatype)
                                {
                                    case DataType.DT_STR:
                                    case DataType.DT_WSTR:
                                        {
                                            string stringValue = value.ToString();
                                            if (enablePadding)
                                            {
                                                // For example, "ab" in a column of length 5 becomes
                                                // "ab   "; a string already at or above that length
                                                // is left unchanged.
                                                value = stringValue.PadRight(expectedCollationName);
                                                stringValue = (string)value;
                                            }
                                            ByteArray.Append(ref bytesToHash, ref count, stringValue, System.Text.Encoding.UTF8);

                                            if (_debugMode)
                                            {
                                                valueBeingHashed = valueBeingHashed + value;
                                            }
                                            break;
                                        }
                                    default:
                                        {
                                            // Numbers, dates and GUIDs are hashed as the strings
                                            // that ValueRetriever builds. Numeric values use
                                            // ToString() with the invariant culture, so the
                                            // machine culture does not change the hash.
                                            ByteArray.Append(ref bytesToHash, ref count, value.ToString(), System.Text.Encoding.UTF8);
                                            if (_debugMode)
                                            {
                                                valueBeingHashed = valueBeingHashed + value;
                                            }
                                                break;
                                        }
                                }

                            }
                        }
                        else
                        {
                            if (_debugMode)
                            {
                                // The debug text shows the null replacement exactly where the
                                // hashed bytes contain it.
                                valueBeingHashed = valueBeingHashed + nullValue;
                            }
                            ByteArray.Append(ref bytesToHash, ref count, nullValue, Encoding.UTF8);
                        }
                    }
                    if (_debugMode)
                    {
                        SendDebugOutPut(valueBeingHashed, oc);
                    }


                    // Hashes only after all inputs of this output column have been appended,
                    // passing count with the array, and stores the result as a string in the
                    // output column.
                    buffer.SetString(oc.OutputColumnId, oc.CreateHash(bytesToHash, count));

                }
            }
        }
        /// <summary>
        /// Hashes the debug text a second time and raises one information event with the text, the
        /// hasher name and the resulting hash.
        /// </summary>
        private void SendDebugOutPut(string arg, HashOutputColumn oc)
        {
            // Sized one larger than the text's character count; Append receives the array by ref,
            // and arg.Length is passed to CreateHash as the byte count.
            byte[] ba = new byte[arg.Length + 1];
            int i = 0;
            ByteArray.Append(ref ba, ref i, arg, System.Text.Encoding.UTF8);
            string ConvertonHastType = oc.CreateHash(ba, arg.Length);
            FireInformationAgain = true;
            // The placeholders are out of order on purpose: {2} is the hash and {1} is the hasher.
            FireInformation(0, ComponentMetaData.Name, string.Format("Value being hashed: {0} into {2} using hashing method {1}", arg, oc.hasher.ToString(), ConvertonHastType));
        }
        /// <summary>
        /// Drops every input column, then marks as read-only each lineage ID listed in any output
        /// column's InputIDs, so only the columns that feed a hash stay selected.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            ComponentMetaData.InputCollection[0].InputColumnCollection.RemoveAll();

            foreach( IDTSOutputColumn100 column in ComponentMetaData.OutputCollection[0].OutputColumnCollection)
            {
                var inputIDs = GetCustomPropertyValueInCollection<string>(column.CustomPropertyCollection, "InputIDs", string.Empty).Split(',');
                // Strips the '#' prefix the same way SetHashes does, so both read the same list of
                // lineage IDs.
                foreach( var inputId in inputIDs.Select(id=>Convert.ToInt32(id.Replace("#", string.Empty))))
                {
                    var input = SetUsageType(ComponentMetaData.InputCollection[0].ID, ComponentMetaData.InputCollection[0].GetVirtualInput(), inputId, DTSUsageType.UT_READONLY);
                }
            }
        }
    }
}
