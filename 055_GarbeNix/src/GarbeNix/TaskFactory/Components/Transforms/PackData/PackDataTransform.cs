/*
 * Combines one or more SSIS inputs into a single output: the main input's columns are mirrored
 * onto the output, plus one NTEXT packed column whose template and format go to the cache writer.
 * At design time, attaching the first input marks it as main and builds the output columns.
 * Validate, ReinitializeMetaData and UpgradeComponent keep that metadata in step, including
 * '#'-prefixed lineage references and the sort requirements of parent-column links. At execution,
 * SetupForExecute builds a DataSet with one table per input and relations from the parent-column
 * properties, then starts a task that runs the InputQueueCache writer. ProcessBuffer queues each
 * input's rows under the input name, and PrimeOutput hands the output buffer to the provider.
 * FinalizeInput closes each queue and, once every queue has reached end of file, waits for that
 * task and ends the output rowset.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using InputCaching;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.CacheWriters;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;

namespace GarbeNix.TaskFactory.Components.Transforms.PackData
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    [ComVisible(false)]
    [DtsPipelineComponent
        (UITypeName =
            "GarbeNix.TaskFactory.Components.UI.Transforms.PackData.PackDataTransformUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        CurrentVersion = 3,
        DisplayName = "TF Pack Data Transform", LocalizationType = typeof (PackDataTransform),
        ComponentType = ComponentType.Transform,
        IconResource = "GarbeNix.TaskFactory.Components.Resources.PackColumns.ico")]
    public class PackDataTransform : MultipleInputDestinationBase, IDisposable
    {
        /// <summary>
        /// Stored as the value of the template format property. SetupForExecute converts it to
        /// PackedDataFormatEnum by member name, so renaming a member here without doing the same
        /// there makes Enum.Parse throw.
        /// </summary>
        public enum TemplateTypeEnum
        {
            Delimited = 0,
            Xml = 1,
            Json = 2
        }

        /// <summary>
        /// The main input is recognised by this property being present, not by its value. Validate,
        /// ReinitializeMetaData, UpgradeComponent, GetMainInput and OnInputPathDetached all look it
        /// up by this exact name.
        /// </summary>
        private const string IsMainInputPropertyName = "Is Main Input";
        /// <summary>
        /// Marks the packed output column. Validate and ReinitializeMetaData test only that the
        /// property exists, while GetPackedDataLineageId also needs its value to be non-null.
        /// </summary>
        private const string IsPackedDataColumn = "Is Packed Data Column";
        private const string PackedDataTemplateProperty = "Pack Data Template";
        private const string PackedDataTemplateFormat = "Pack Data Template Format";
        /// <summary>
        /// Holds either "Input.Column" or "Input.#LineageId", naming the column of another input
        /// that this input column relates to.
        /// </summary>
        private const string ParentColumnPropertyName = "ParentColumn";
        /// <summary>
        /// Used as the error code of every FireErrorWithArgs call in this class.
        /// </summary>
        private const int ComponentErrorCode = -1073548540;
        /// <summary>
        /// Used only by IsSortedOnColumn when it reports an input that is unsorted or not sorted on
        /// a required column.
        /// </summary>
        private const int SortErrorCode = 7;

        /// <summary>
        /// Filled by CreatePackDataProvider with one table per input, named after that input, and
        /// disposed in Dispose.
        /// </summary>
        private readonly DataSet _packDataSet = new DataSet();
        /// <summary>
        /// Maps each input column lineage ID to "InputName.ColumnName". CreatePackDataProvider
        /// fills it with Add, which throws on a lineage ID that is already present, so it is filled
        /// once per instance.
        /// </summary>
        private readonly Dictionary<int, string> _virtualOutputIdsToVirtualInputIdAndNames = new Dictionary<int, string>();
        /// <summary>
        /// Created in SetupForExecute. ProcessBuffer and FinalizeInput depend on it, so execution
        /// setup must come before any buffer arrives.
        /// </summary>
        private InputQueueCache _inputQueueCache;
        private IInputCacheWriter _inputCacheDataWriter;
        /// <summary>
        /// Runs InitTask. It is started in SetupForExecute and awaited without a timeout in
        /// FinalizeInput once every input has ended.
        /// </summary>
        private Task _initTask;
        private IInputCacheDataProvider _packDataProvider;
        /// <summary>
        /// Stays null until PrimeOutput matches the output ID. While it is null, FinalizeInput does
        /// not end the rowset.
        /// </summary>
        private IPipelineBufferWrapper _pipelineBuffer;
        private PackedDataFormatEnum _templateFormat;

        protected override string InitialName
        {
            get { return "TF Pack Data Transform"; }
        }

        protected override string InitialDescription
        {
            get { return "The Pack Data Transform uses templates to create a single column using multiple input columns"; }
        }

        /// <summary>
        /// No post-processing is done on input columns.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        ///     We need to supply the output ID's so that we can know which buffers correspond to which input cache.
        ///     This primes the pipeline by associating output ID's with written buffers.
        /// </summary>
        /// <param name="outputs"></param>
        /// <param name="outputIDs"></param>
        /// <param name="buffers"></param>
        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            // Loops over the first 'outputs' entries of both arrays, not over their lengths. The
            // provider must already exist from SetupForExecute, because the wrapper is assigned to
            // it.
            if (outputIDs == null)
            {
                throw new ArgumentNullException("outputIDs");
            }
            if (buffers == null)
            {
                throw new ArgumentNullException("buffers");
            }
            // With no buffers nothing is primed, and _pipelineBuffer keeps whatever value it had.
            if (buffers.Length < 1)
            {
                return;
            }
            for (var i = 0; i < outputs; i++)
            {
                // Set internal buffer references for output columns
                if (outputIDs[i] == ComponentMetaData.OutputCollection[0].ID)
                {
                    // Only output 0 exists. The same wrapper goes to the provider and is later
                    // ended by FinalizeInput.
                    _pipelineBuffer = new PipelineBufferWrapper(buffers[i]);
                    _packDataProvider.BufferWrapper = _pipelineBuffer;
                }
            }
        }

        /// <summary>
        ///     Called when an input is added to the component.
        ///     The first attached input becomes the main input, whose columns and the "packed" column
        ///     are created on the output.
        /// </summary>
        /// <param name="inputID"></param>
        public override void OnInputPathAttached(int inputID)
        {
            base.OnInputPathAttached(inputID);
            var input = ComponentMetaData.InputCollection.FindObjectByID(inputID);

            // Error rows are not redirected for any attached input.
            input.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;
            SetupInputColumnsFromVirtualInput(input);

            // This should only happen on the first time since we only can have one main input
            if (ComponentMetaData.InputCollection.OfType<IDTSInput100>().Count(i => i.IsAttached) != 1)
            {
                return;
            }

            // Only the presence of this property matters to the lookups, so its value is not read
            // anywhere in this class.
            var isMainProperty = MetadataHelpers.CreateCustomPropertyInCollection(input.CustomPropertyCollection,
                IsMainInputPropertyName, string.Empty, true, string.Empty, true);
            CreateMainInput(input);
        }

        private void CreateMainInput(IDTSInput100 input)
        {
            // Each main input column gets an output column with the same name and data type.
            // Validate later matches these columns back by name, ignoring case.
            var output = ComponentMetaData.OutputCollection[0];
            foreach (IDTSInputColumn100 inputColumn in input.InputColumnCollection)
            {
                var outputColumn = output.OutputColumnCollection.New();
                outputColumn.Name = inputColumn.Name;
                outputColumn.SetDataTypeProperties(inputColumn.DataType, inputColumn.Length, inputColumn.Precision,
                    inputColumn.Scale, inputColumn.CodePage);
                // Stores the column lineage as "#<id>", for example "#57", with ContainsID set so
                // the value is treated as an object ID. CreatePackDataProvider strips the '#' to
                // match output columns to input columns.
                MetadataHelpers.CreateCustomPropertyInCollection(outputColumn.CustomPropertyCollection,
                    "Input Column Lineage Id", string.Empty,
                    string.Format(CultureInfo.InvariantCulture, "#{0}", inputColumn.LineageID), string.Empty, false).ContainsID = true;
            }

            // The packed output column is special and we need it to be created when the main input is attached.
            var packedColumn = output.OutputColumnCollection.New();
            packedColumn.Name = "PackedColumn";
            // A Unicode text stream, so length, precision, scale and code page are all zero.
            // CreatePackedDataColumn builds the same column and must stay identical to this.
            packedColumn.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);
            var packedProp = packedColumn.CustomPropertyCollection.New();
            packedProp.Name = IsPackedDataColumn;
            packedProp.Value = true;
        }

        /// <summary>
        /// Detaching the main input removes every output column except the packed one, so a newly
        /// attached first input can rebuild them. Other inputs are only removed.
        /// </summary>
        public override void OnInputPathDetached(int inputID)
        {
            // Clean the metadata so we don't end up with invalid data in it the next execution or reinitialize.
            if (
                MetadataHelpers.GetCustomPropertyInCollection(
                    ComponentMetaData.InputCollection.GetObjectByID(inputID).CustomPropertyCollection,
                    IsMainInputPropertyName) != null)
            {
                var output = ComponentMetaData.OutputCollection[0];
                var command = from outputColumn in output.OutputColumnCollection.Cast<IDTSOutputColumn100>()
                    let packedProp = MetadataHelpers.GetCustomPropertyInCollection(outputColumn.CustomPropertyCollection, IsPackedDataColumn)
                        where packedProp == null
                    select outputColumn.ID;
                // The IDs are materialised with ToList so the collection is not changed while the
                // query is still reading it.
                foreach (var id in command.ToList())
                {
                    output.OutputColumnCollection.RemoveObjectByID(id);
                }
            }
            ComponentMetaData.InputCollection.RemoveObjectByID(inputID);
        }

        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsPackDataTransformEnabled");
            // The checks run in order and return at the first failure. Missing metadata returns
            // VS_NEEDSNEWMETADATA so the designer calls ReinitializeMetaData, and configuration
            // errors return VS_ISBROKEN.
            if (base.Validate() != DTSValidationStatus.VS_ISCORRUPT)
            {
                var fireAgain = false;
                if (ComponentMetaData.InputCollection.Count <= 0)
                {
                    ErrorSupport.FireErrorWithArgs(ComponentErrorCode, out fireAgain,
                        "Incorrect number of inputs. Must have at least one input.");
                    return DTSValidationStatus.VS_ISBROKEN;
                }
                // The main input is the first input carrying the main-input property, found by
                // name the same way as GetMainInput.
                var mainInput = ComponentMetaData.InputCollection.OfType<IDTSInput100>()
                    .FirstOrDefault(
                        i => i.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Any(c => c.Name == IsMainInputPropertyName));

                if (mainInput == null)
                {
                    ErrorSupport.FireErrorWithArgs(ComponentErrorCode, out fireAgain,
                        "You must choose a Main Input in the user interface.");
                    return DTSValidationStatus.VS_ISBROKEN;
                }
                // An empty or missing template breaks validation, because SetupForExecute passes
                // it straight to the cache writer.
                string template = Convert.ToString(ComponentMetaData.CustomPropertyCollection[PackedDataTemplateProperty].Value,
                    CultureInfo.InvariantCulture);
                if (string.IsNullOrEmpty(template))
                {
                    ErrorSupport.FireErrorWithArgs(ComponentErrorCode, out fireAgain,
                        "A template hasn't been defined. Create a template for packed data in the Template tab.");
                    return DTSValidationStatus.VS_ISBROKEN;
                }
                if (
                    ComponentMetaData.OutputCollection[0].OutputColumnCollection.OfType<IDTSOutputColumn100>()
                        .FirstOrDefault(c => c.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Any(p => p.Name == IsPackedDataColumn)) ==
                    null)
                {
                    ErrorSupport.FireErrorWithArgs(ComponentErrorCode, out fireAgain,
                        "The Packed Data output column is missing. This should never occur unless it was deleted manually. The metadata will be refreshed.");
                    // ReinitializeMetaData recreates the packed column when it is missing.
                    return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                }
                // Each parent-column link requires both inputs to be sorted on the linked columns.
                DTSValidationStatus linkStatus = IsInputLinkedProperly();
                if (linkStatus != DTSValidationStatus.VS_ISVALID)
                {
                    return linkStatus;
                }
                if (!ComponentMetaData.AreInputColumnsValid)
                {
                    return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                }
                // Every column of each attached input must be selected, which CreateVirtualColumns
                // guarantees. Example: with 5 upstream columns and 4 selected, the counts differ
                // and new metadata is requested.
                foreach (IDTSInput100 input in ComponentMetaData.InputCollection)
                {
                    if (!input.Dangling)
                    {
                        if (input.GetVirtualInput().VirtualInputColumnCollection.Count != input.InputColumnCollection.Count)
                        {
                            return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                        }
                    }
                }
                // Every mirrored output column needs a main input column of the same name,
                // ignoring case. A renamed or removed upstream column therefore triggers
                // ReinitializeMetaData.
                foreach (var outputColumn in
                    ComponentMetaData.OutputCollection[0].OutputColumnCollection.Cast<IDTSOutputColumn100>()
                        .Where(c => !c.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Any(p => p.Name == IsPackedDataColumn))
                    )
                {
                    if (
                        mainInput.InputColumnCollection.OfType<IDTSInputColumn100>()
                            .FirstOrDefault(inputCol => string.Compare(inputCol.Name, outputColumn.Name, StringComparison.OrdinalIgnoreCase) == 0) == null)
                    {
                        return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                    }
                }
            }
            return DTSValidationStatus.VS_ISVALID;
        }

        /// <summary>
        /// Checks each input column whose ParentColumn property is set. The referenced column and
        /// the column itself must both be sort keys of their inputs, and the first failure returns
        /// VS_ISBROKEN.
        /// </summary>
        private DTSValidationStatus IsInputLinkedProperly()
        {
            foreach (IDTSInput100 input in ComponentMetaData.InputCollection.OfType<IDTSInput100>())
            {
                foreach (IDTSInputColumn100 inputColumn in input.InputColumnCollection.OfType<IDTSInputColumn100>())
                {
                    var parentColumn = ComponentBase.GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection,
                        ParentColumnPropertyName, string.Empty);
                    if (!string.IsNullOrEmpty(parentColumn))
                    {
                        string tempColumn = parentColumn;
                        // A '#' reference is turned into a column name. Example: "Orders.#42"
                        // splits into "Orders" and "#42", lineage 42 is looked up in the Orders
                        // virtual input, and the result becomes "Orders.<name of that column>".
                        // The split on '.' requires input and column names without dots.
                        if (parentColumn.Contains("#"))
                        {
                            var values = tempColumn.Split('.');
                            var column =
                                ComponentMetaData.InputCollection[values[0]].GetVirtualInput().VirtualInputColumnCollection
                                    .GetVirtualInputColumnByLineageID(Convert.ToInt32(values[1].Replace("#", string.Empty),
                                        CultureInfo.InvariantCulture));
                            tempColumn = string.Format(CultureInfo.InvariantCulture, "{0}.{1}", values[0], column.Name);
                        }
                        if (!IsSortedOnColumn(tempColumn))
                        {
                            return DTSValidationStatus.VS_ISBROKEN;
                        }
                        if (!IsSortedOnColumn(string.Format(CultureInfo.InvariantCulture, "{0}.{1}", input.Name, inputColumn.Name)))
                        {
                            return DTSValidationStatus.VS_ISBROKEN;
                        }
                    }
                }
            }
            return DTSValidationStatus.VS_ISVALID;
        }

        /// <summary>
        /// This functions checks if the input is sorted on the column passed in. This is done by checking for a positive
        /// sort key position in the virtual input columns.
        /// </summary>
        /// <param name="tempColumn"></param>
        /// <returns></returns>
        private bool IsSortedOnColumn(string tempColumn)
        {
            // Expects "InputName.ColumnName". The input is looked up by name, and the column by
            // name in its virtual input.
            string[] sortedValues = tempColumn.Split('.');
            IDTSInput100 input = ComponentMetaData.InputCollection[sortedValues[0]];
            IDTSVirtualInput100 virtualInput = input.GetVirtualInput();
            IDTSVirtualInputColumn100 vircol = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByName(string.Empty, sortedValues[1]);
            // The upstream output must be flagged as sorted as a whole before any single column is
            // checked.
            if (!virtualInput.IsSorted)
            {
                FireError(SortErrorCode, ComponentMetaData.Name,
                    string.Format(CultureInfo.InvariantCulture, "Input '{0}' must have sorted input.", input.Name));
                return false;
            }
            // A SortKeyPosition of 0 means the column is not a sort key. Any nonzero position
            // passes, whether positive for ascending or negative for descending.
            if (vircol.SortKeyPosition == 0)
            {
                FireError(SortErrorCode, ComponentMetaData.Name,
                    string.Format(CultureInfo.InvariantCulture, "Input '{0}' needs to be sorted on column '{1}'.", input.Name, vircol.Name));
                return false;
            }
            return true;
        }

        /// <summary>
        /// Every usage type is accepted for virtual input columns.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Rebuilds in this order: the packed column if it is missing, full column selection for
        /// every attached input, and then the output columns synced with the main input, before the
        /// base class runs.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            if (
                ComponentMetaData.OutputCollection[0].OutputColumnCollection.OfType<IDTSOutputColumn100>()
                    .FirstOrDefault(c => c.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Any(p => p.Name == IsPackedDataColumn)) == null)
            {
                CreatePackedDataColumn(ComponentMetaData.OutputCollection[0]);
            }
            foreach (IDTSInput100 input in ComponentMetaData.InputCollection)
            {
                if (!input.Dangling)
                {
                    CreateVirtualColumns(input);
                }
            }
            IDTSInput100 mainInput =
                ComponentMetaData.InputCollection.OfType<IDTSInput100>()
                    .FirstOrDefault(i => i.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Any(c => c.Name == IsMainInputPropertyName));
            CreateInputColumns(mainInput, ComponentMetaData.OutputCollection[0]);
            base.ReinitializeMetaData();
        }

        /// <summary>
        /// Syncs the output with the main input by name, ignoring case, and never touches the
        /// packed column. Columns that already match keep their existing data type properties.
        /// </summary>
        private void CreateInputColumns(IDTSInput100 mainInput, IDTSOutput100 output)
        {
            // IDs are collected first and removed afterwards, so the output collection is not
            // changed while the query enumerates it.
            var inputsToRemove = new List<int>();

            //remove output columns that no longer exist in the main input
            foreach (var column in
                from c2 in output.OutputColumnCollection.Cast<IDTSOutputColumn100>()
                let isPackedColumn =
                    c2.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Any(p => p.Name == IsPackedDataColumn)
                where !isPackedColumn
                where
                    mainInput.InputColumnCollection.OfType<IDTSInputColumn100>()
                        .FirstOrDefault(c1 => string.Compare(c1.Name, c2.Name, StringComparison.OrdinalIgnoreCase) == 0) == null
                select c2)
            {
                inputsToRemove.Add(column.ID);
            }
            inputsToRemove.ForEach(c => output.OutputColumnCollection.RemoveObjectByID(c));

            //create extranal columns if necessary
            foreach (var column in
                mainInput.InputColumnCollection.Cast<IDTSInputColumn100>()
                    .Where(
                        column => output.OutputColumnCollection.OfType<IDTSOutputColumn100>().FirstOrDefault(c => string.Compare(c.Name, column.Name, StringComparison.OrdinalIgnoreCase) == 0) == null)
                )
            {
                var newOutputCol = output.OutputColumnCollection.New();

                newOutputCol.Name = column.Name;
                newOutputCol.SetDataTypeProperties(column.DataType, column.Length, column.Precision, column.Scale, column.CodePage);

                MetadataHelpers.CreateCustomPropertyInCollection(newOutputCol.CustomPropertyCollection,
                    "Input Column Lineage Id", string.Empty,
                    string.Format(CultureInfo.InvariantCulture, "#{0}", column.LineageID), string.Empty, false).ContainsID = true;
            }
        }

        /// <summary>
        /// Selects every upstream column that is not yet an input column, as read-only, which is
        /// what the column count check in Validate expects.
        /// </summary>
        private void CreateVirtualColumns(IDTSInput100 input)
        {
            IDTSVirtualInput100 virtInput = input.GetVirtualInput();
            foreach (IDTSVirtualInputColumn100 column in virtInput.VirtualInputColumnCollection)
            {
                IDTSInputColumn100 inputColumn = null;
                if (column.IsAssociatedWithOutputColumn)
                {
                    try
                    {
                        // A failed lookup leaves inputColumn null and is treated the same as a
                        // column that is not selected.
                        inputColumn = input.InputColumnCollection.GetInputColumnByLineageID(column.LineageID);
                    }
                    catch
                    {
                    }
                    if (inputColumn == null)
                    {
                        SetUsageType(input.ID, virtInput, column.LineageID, DTSUsageType.UT_READONLY);
                    }
                }
            }
        }

        /// <summary>
        /// Must match the packed column built in CreateMainInput, because Validate and
        /// GetPackedDataLineageId find it only through the marker property.
        /// </summary>
        private static void CreatePackedDataColumn(IDTSOutput100 output)
        {
            var newOutputCol = output.OutputColumnCollection.New();
            newOutputCol.Name = "PackedColumn";
            newOutputCol.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);
            var packedProp = newOutputCol.CustomPropertyCollection.New();
            packedProp.Name = IsPackedDataColumn;
            packedProp.Value = true;
        }

        /// <summary>
        ///     Reads every row of the buffer and queues the values in the input cache of the input.
        /// </summary>
        /// <param name="inputId"></param>
        /// <param name="buffer"></param>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // The value order in each row follows ColumnInfos.Values. CreatePackDataProvider adds
            // the DataTable columns in the same order, so each position maps to the matching table
            // column.
            string name = InputInfos[inputId].Name;
            var list = new List<object[]>();
            var columnCount = InputInfos[inputId].ColumnInfos.Count;
            while (buffer.NextRow())
            {
                var row = new object[columnCount];
                for (var i = 0; i < columnCount; i++)
                {
                    ColumnInfo columnInfo = InputInfos[inputId].ColumnInfos.Values.ElementAt(i);
                    row[i] = BufferValueToRecordValue(buffer, columnInfo);
                }
                list.Add(row);
            }
            // The whole buffer is handed over in one call under the input name, which is also the
            // DataTable name. An empty buffer adds an empty list.
            _inputQueueCache.AddRows(name, list);
        }

        private static object BufferValueToRecordValue(PipelineBuffer buffer, ColumnInfo columnInfo)
        {
            int columnIndex = columnInfo.BufferIndex;
            object objVal;
            // Null and DBNull buffer values both become DBNull.Value. The columns of the pack
            // DataSet allow this because AllowDBNull is set.
            if (!buffer.IsNull(columnIndex) && !buffer[columnIndex].Equals(DBNull.Value) && buffer[columnIndex] != null)
            {
                objVal = buffer[columnIndex];
                if (objVal != null)
                {
                    // Long data comes out of the buffer as a BlobColumn. Images are base64
                    // encoded, so bytes 0x01 0x02 become "AQI=", and text streams are read as
                    // strings. Any other blob type throws.
                    var blobColumn = objVal as BlobColumn;
                    if (blobColumn != null)
                    {
                        switch (blobColumn.ColumnInfo.DataType)
                        {
                            case DataType.DT_IMAGE:
                                // Reads the whole blob from offset 0. The length is cast to int,
                                // so the blob must fit in an int-sized array.
                                return Convert.ToBase64String(blobColumn.GetBlobData(0, (int)blobColumn.Length));

                            case DataType.DT_TEXT:
                            case DataType.DT_NTEXT:
                                return buffer.GetString(columnIndex);

                            default:
                                throw new Exception("Unhandled long data found in buffer.");
                        }
                    }
                    return objVal;
                }
            }
            return DBNull.Value;
        }

        /// <summary>
        ///     FinalizeInput happens once per input and marks each input as being finalized after its buffer has been processed.
        /// </summary>
        /// <param name="inputId"></param>
        protected override void FinalizeInput(int inputId)
        {
            string inputName = InputInfos[inputId].Name;
            // Marks this input's queue as closed. Each input calls this once, after its last
            // buffer.
            _inputQueueCache.CloseInput(inputName);

            // Start pushing finished rows downstream if all the inputs have been finalized
            if (!_inputQueueCache.Queues.Any(q => !q.Value.IsEof))
            {
                // We can finalize the pack data cache
                if (!_initTask.IsCompleted)
                {
                    // Waits with no timeout, so the rowset is ended only after the writer task has
                    // finished.
                    _initTask.Wait();
                }
                if (_pipelineBuffer != null)
                {
                    _pipelineBuffer.SetEndOfRowset();
                }
            }
        }

        /// <summary>
        ///     Upgrades the metadata of components saved with an older version.
        ///     Adds the template format property and the input column lineage references of the output columns.
        /// </summary>
        /// <param name="version"></param>
        protected override void UpgradeComponent(int version)
        {
            // The target version is the attribute's CurrentVersion, so raising that value is what
            // triggers these upgrade steps.
            int cv =
                ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof (DtsPipelineComponentAttribute), false))
                    .CurrentVersion;

            if (cv == ComponentMetaData.Version)
            {
                return;
            }
            // Steps are cumulative: a version 1 component gets both the format property, with
            // Delimited as default, and the lineage references.
            if (ComponentMetaData.Version <= 1)
            {
                var templateProp = MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                    PackedDataTemplateFormat, "Format used to generate the pack data and escaping data correctly", TemplateTypeEnum.Delimited,
                    typeof (TemplateTypeEnum).AssemblyQualifiedName, true);
            }
            if (ComponentMetaData.Version <= 2)
            {
                var input =
                    ComponentMetaData.InputCollection.OfType<IDTSInput100>()
                        .FirstOrDefault(i => i.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Any(p => p.Name == IsMainInputPropertyName));
                // Without a main input it returns before the version is updated, so the next
                // upgrade runs these steps again.
                if (input == null)
                {
                    return;
                }
                foreach (var outputColumn in ComponentMetaData.OutputCollection[0].OutputColumnCollection.Cast<IDTSOutputColumn100>())
                {
                    // Output columns are matched to main input columns by name, ignoring case. The
                    // packed column normally has no match and is skipped.
                    var inputColumn =
                        input.InputColumnCollection.OfType<IDTSInputColumn100>().FirstOrDefault(inCol => inCol.Name.Equals(outputColumn.Name, StringComparison.OrdinalIgnoreCase));
                    if (inputColumn != null)
                    {
                        var lineageProp = MetadataHelpers.CreateCustomPropertyInCollection(outputColumn.CustomPropertyCollection,
                            "Input Column Lineage Id", string.Empty,
                            string.Format(CultureInfo.InvariantCulture, "#{0}", inputColumn.LineageID), string.Empty, false);

                        lineageProp.Value = string.Format(CultureInfo.InvariantCulture, "#{0}", inputColumn.LineageID);
                        lineageProp.ContainsID = true;
                    }
                }
            }
            // Written only after every step above has run, so a component stays at its old version
            // if any step returns early.
            ComponentMetaData.Version = cv;
        }

        #region IDisposable Members

        public void Dispose()
        {
            Dispose(true);
        }

        protected virtual void Dispose(bool disposing)
        {
            // Only the DataSet needs disposing, and only when called through Dispose().
            if (!disposing)
            {
                return;
            }
            if (_packDataSet != null)
            {
                _packDataSet.Dispose();
            }
        }

        #endregion

        /// <summary>
        ///     Runs on the init task and writes the queued input data.
        /// </summary>
        private void InitTask()
        {
            // Runs on a thread-pool task, so any exception surfaces through _initTask rather than
            // on the calling thread.
            _inputQueueCache.WriteData();
        }

        protected override void SetupComponent()
        {
            // Creates the single output that every other method reaches as OutputCollection[0],
            // with an empty template and the Delimited format as defaults.
            base.SetupComponent();
            MainInput.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;
            IDTSOutput100 output = ComponentMetaData.OutputCollection.New();
            output.Name = "Output";
            output.IsErrorOut = false;

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, PackedDataTemplateProperty,
                "Template used to pack data", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, PackedDataTemplateFormat,
                "Format used to generate the pack data and escaping data correctly", TemplateTypeEnum.Delimited,
                typeof (TemplateTypeEnum).AssemblyQualifiedName, true);
        }

        /// <summary>
        /// Order matters: the provider and its DataSet are built first, then the writer and the
        /// queue cache, and only then is the writer task started.
        /// </summary>
        protected override void SetupForExecute()
        {
            // Builds tables from InputInfos, so the base class must have filled InputInfos before
            // this runs.
            _packDataProvider = CreatePackDataProvider();
            IDTSInput100 mainInput = GetMainInput();
            int packedColLineageId = GetPackedDataLineageId();
            // Converts the packed column's lineage ID into its index in the output buffer, which
            // is where the writer puts the packed value.
            int packedColumnIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.OutputCollection[0].Buffer, packedColLineageId);
            string template = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                PackedDataTemplateProperty, string.Empty);
            // The stored value is a TemplateTypeEnum (0 when missing); it is matched to the
            // PackedDataFormatEnum member of the same name, as the two enums number them differently.
            _templateFormat =
                (PackedDataFormatEnum)Enum.Parse(typeof(PackedDataFormatEnum), ((TemplateTypeEnum)Convert.ToInt32(
                    MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, PackedDataTemplateFormat, 0))).ToString());
            // GetMainInput returns null when no input carries the main marker. Validate rejects
            // that case before execution.
            _inputCacheDataWriter = new InputCachePackDataWriter(mainInput.Name, template, packedColumnIndex,
                ComponentMetaData.OutputCollection[0].ID, _templateFormat);
            _inputQueueCache = new InputQueueCache(_inputCacheDataWriter, _packDataProvider);

            // Kick off our task that gets everything 'fired up'.
            _initTask = Task.Factory.StartNew(InitTask);

            // Wait for the task to finish with a limited timeout (we don't want to hang indefinitely)
            bool res = _initTask.Wait(1000);
            if (_initTask.IsFaulted)
            {
                bool fireAgain;
                ErrorSupport.FireErrorWithArgs(ComponentErrorCode, out fireAgain,
                    string.Format(CultureInfo.InvariantCulture, "An error occurred during the startup process. Error was '{0}'",
                        _initTask.Exception.Message));
            }
        }

        /// <summary>
        /// Returns the lineage of the first output column whose packed marker has a non-null value,
        /// and throws when there is none.
        /// </summary>
        private int GetPackedDataLineageId()
        {
            foreach (IDTSOutputColumn100 outputColumn in ComponentMetaData.OutputCollection[0].OutputColumnCollection)
            {
                var customProperty = MetadataHelpers.GetCustomPropertyValueInCollection<object>(outputColumn.CustomPropertyCollection,
                    IsPackedDataColumn, null);
                if (customProperty != null)
                {
                    return outputColumn.LineageID;
                }
            }
            throw new Exception("Could not find packed data column in the output");
        }

        /// <summary>
        /// Returns null when no input has the main-input property.
        /// </summary>
        private IDTSInput100 GetMainInput()
        {
            return
                ComponentMetaData.InputCollection.OfType<IDTSInput100>()
                    .FirstOrDefault(i => i.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Any(c => c.Name == IsMainInputPropertyName));
        }

        /// <summary>
        ///     Builds a data set with one table per input, relates the tables through their parent columns
        ///     and wraps it in an input cache data provider.
        /// </summary>
        /// <returns></returns>
        private IInputCacheDataProvider CreatePackDataProvider()
        {
            // Maps each input name to its parent links, stored as pairs of parent "Input.Column"
            // and child "Input.Column". GetDataRelations turns each non-empty list into one
            // relation.
            var outputColumnRelation = new Dictionary<string, List<Tuple<string, string>>>();

            // Map each column lineage ID to its "<input>.<column>" name so parent column references can be resolved.
            foreach (var virtualInput in InputInfos.Values)
            {
                foreach (ColumnInfo columnInfo in virtualInput.ColumnInfos.Values)
                {
                    _virtualOutputIdsToVirtualInputIdAndNames.Add(columnInfo.LineageId,
                        string.Format(CultureInfo.InvariantCulture, "{0}.{1}", virtualInput.Name, columnInfo.Name));
                }
            }
            foreach (RowsetDescriptor virtInfo in InputInfos.Values)
            {
                // The table name equals the input name, which ProcessBuffer uses as the queue name
                // and GetColumn uses as the table lookup.
                var newTable = new DataTable(virtInfo.Name);
                outputColumnRelation.Add(virtInfo.Name, new List<Tuple<string, string>>());

                foreach (ColumnInfo info in virtInfo.ColumnInfos.Values)
                {
                    var whatimlookingfor = info;
                    // Only main input columns have an output column whose "#<lineage>" property
                    // matches, so for other inputs this lookup gives null.
                    var outputColumn =
                        ComponentMetaData.OutputCollection[0].OutputColumnCollection.OfType<IDTSOutputColumn100>()
                            .FirstOrDefault(c => c.CustomPropertyCollection.OfType<IDTSCustomProperty100>().Any(p => p.Name == "Input Column Lineage Id" && Convert.ToInt32(p.Value.ToString().Replace("#", "")) == whatimlookingfor.LineageId));

                    bool wasCapped = false;
                    // The buffer data type is converted to the managed type of the DataTable
                    // column, and the capped flag is not used.
                    var type =
                        PipelineComponent.BufferTypeToDataRecordType(PipelineComponent.ConvertBufferDataTypeToFitManaged(info.DataType,
                            ref wasCapped));
                    var newColumn = newTable.Columns.Add(info.Name, type);
                    newColumn.AllowDBNull = true;
                    // The caption holds a buffer index as text: the output buffer position for
                    // mirrored main input columns, or the input buffer index otherwise.
                    newColumn.Caption = outputColumn != null
                        ? BufferManager.FindColumnByLineageID(ComponentMetaData.OutputCollection[0].Buffer, outputColumn.LineageID).ToString()
                        : info.BufferIndex.ToString();
                    object virtInputParentColumn;
                    if (info.CustomProperties.TryGetValue(ParentColumnPropertyName, out virtInputParentColumn))
                    {
                        if (!string.IsNullOrEmpty(virtInputParentColumn.ToString()))
                        {
                            string tempColumn = virtInputParentColumn.ToString();
                            // A '#' parent reference is resolved through the lineage map. Example:
                            // "Customers.#12" becomes the map entry for 12, such as
                            // "Customers.CustomerId", so every stored pair uses column names.
                            if (virtInputParentColumn.ToString().Contains("#"))
                            {
                                var values = tempColumn.Split('.');
                                tempColumn = _virtualOutputIdsToVirtualInputIdAndNames[Convert.ToInt32(values[1].Replace("#", string.Empty), CultureInfo.InvariantCulture)];
                            }
                            outputColumnRelation[virtInfo.Name].Add(new Tuple<string, string>(tempColumn,
                            string.Format(CultureInfo.InvariantCulture, "{0}.{1}", virtInfo.Name, info.Name)));
                        }
                    }
                }
                _packDataSet.Tables.Add(newTable);
            }
            // Relations are added with their default constraints, and turning off enforcement lets
            // child rows load without matching parent rows or unique parent values.
            _packDataSet.EnforceConstraints = false;
            _packDataSet.Relations.AddRange(GetDataRelations(outputColumnRelation));
            return new DataSetInputCache(_packDataSet);
        }

        /// <summary>
        ///     Creates one data relation per input table that has parent column references. The parent columns
        ///     of the referenced inputs are related to the columns of the referencing input, so that the template
        ///     parser can resolve the rows across the different inputs.
        /// </summary>
        /// <param name="dataRelationships"></param>
        /// <returns></returns>
        private DataRelation[] GetDataRelations(Dictionary<string, List<Tuple<string, string>>> dataRelationships)
        {
            // Inputs without parent links produce no relation. Example: input "OrderLines" linked
            // to "Orders" gives a relation named "Orders_OrderLines".
            var relationships = new List<DataRelation>();
            foreach (var dataRelationship in dataRelationships)
            {
                if (dataRelationship.Value.Count > 0)
                {
                    var columnPairs = new List<DataColumn>();
                    var foreignColumnPairs = new List<DataColumn>();
                    foreach (var t in dataRelationship.Value)
                    {
                        columnPairs.Add(GetColumn(t.Item1));
                        foreignColumnPairs.Add(GetColumn(t.Item2));
                    }
                    // The parent table is taken from the first pair, so all parent columns of one
                    // input must come from the same table, or the DataRelation constructor throws.
                    string parentTable = columnPairs[0].Table.TableName;
                    string relName = string.Format(CultureInfo.InvariantCulture, "{0}_{1}", parentTable, dataRelationship.Key);
                    relationships.Add(new DataRelation(relName, columnPairs.ToArray(), foreignColumnPairs.ToArray()));
                }
            }
            return relationships.ToArray();
        }

        /// <summary>
        ///     Gets the column info so we can create DataTable relations
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        private DataColumn GetColumn(string key)
        {
            // Turns an "Input.Column" key into the DataColumn of the table named after that input.
            string pointName;
            string columnLineageIdAsString;

            // #means this is a column ID not the name
            DataSetInputCache.SplitSourceMapping(key, out pointName, out columnLineageIdAsString);
            columnLineageIdAsString = columnLineageIdAsString.Replace("#", string.Empty);
            // A numeric column part is read as a lineage ID and resolved to the column name.
            // Example: "Orders.#42" finds lineage 42 in the Orders input, and that column's name
            // is used for the table column. Otherwise the part is used directly as the column
            // name.
            if (IsNumeric(columnLineageIdAsString))
            {
                var inputResults =
                    InputInfos.Where(c => c.Value.Name == pointName).FirstOrDefault();
                var column =
                    inputResults.Value.ColumnInfos.Where(
                        c => c.Value.LineageId == Convert.ToInt32(columnLineageIdAsString, CultureInfo.InvariantCulture)).FirstOrDefault();

                // Resolve the lineage ID to the name of the column in the table.
                return _packDataSet.Tables[pointName].Columns[column.Value.Name];
            }
            return _packDataSet.Tables[pointName].Columns[columnLineageIdAsString];
        }
    }
}
