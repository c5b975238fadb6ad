// Stands in for PipelineComponent, DtsPipelineComponentAttribute and the pipeline exceptions of the SSIS
// assembly Microsoft.SqlServer.PipelineHost (namespace Microsoft.SqlServer.Dts.Pipeline): the base class of
// managed data flow components, with the default design-time behaviour on the in-memory metadata.
using System;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper.InMemory;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace Microsoft.SqlServer.Dts.Pipeline
{
    public enum ComponentType { SourceAdapter = 0, Transform = 1, DestinationAdapter = 2 }

    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class DtsPipelineComponentAttribute : Attribute
    {
        public string DisplayName { get; set; }
        public string Description { get; set; }
        public ComponentType ComponentType { get; set; }
        public string IconResource { get; set; }
        public string UITypeName { get; set; }
        public int CurrentVersion { get; set; }
        public bool SupportsBackPressure { get; set; }
        public Type LocalizationType { get; set; }
    }

    /// <summary>An error a component reports with an HRESULT (DTS_E_...).</summary>
    public class PipelineComponentHResultException : Exception
    {
        public PipelineComponentHResultException(int hResult) : base("Error 0x" + hResult.ToString("X8")) { HResult = hResult; }
        public PipelineComponentHResultException(string message, int hResult) : base(message) { HResult = hResult; }
    }

    /// <summary>Posts events for a component through its metadata; the text of an HRESULT is its code followed by the arguments given.</summary>
    public sealed class ComponentErrorSupport
    {
        private readonly IDTSComponentMetaData100 _metadata;
        internal ComponentErrorSupport(IDTSComponentMetaData100 metadata) { _metadata = metadata; }

        private static string Text(int hr, object[] args) =>
            "0x" + hr.ToString("X8") + (args == null || args.Length == 0 ? string.Empty : ": " + string.Join(", ", args.Select(a => a is object[] inner ? string.Join(", ", inner) : Convert.ToString(a))));

        public void FireError(int hr, out bool cancel) => FireErrorWithArgs(hr, out cancel);

        public void FireErrorWithArgs(int hr, out bool cancel, params object[] args) =>
            _metadata.FireError(hr, _metadata.Name, Text(hr, args), string.Empty, 0, out cancel);

        public void FireWarningWithArgs(int hr, params object[] args) => _metadata.FireWarning(hr, _metadata.Name, Text(hr, args), string.Empty, 0);

        public void FireInformation(int informationCode, string description, string helpFile, int helpContext, ref bool fireAgain) =>
            _metadata.FireInformation(informationCode, _metadata.Name, description, helpFile, helpContext, ref fireAgain);
    }

    public class UnsupportedDataRecordTypeException : Exception
    {
        public UnsupportedDataRecordTypeException() { }
        public UnsupportedDataRecordTypeException(string message) : base(message) { }
    }

    public class PipelineComponent : IDTSDesigntimeComponent100, IManagedComponentHost
    {
        public IDTSComponentMetaData100 ComponentMetaData { get; private set; }
        public IDTSBufferManager100 BufferManager { get; private set; }
        public IDTSVariableDispenser100 VariableDispenser { get; private set; }

        /// <summary>Posts the component's errors, warnings and information by HRESULT.</summary>
        public ComponentErrorSupport ErrorSupport => new ComponentErrorSupport(ComponentMetaData);

        void IManagedComponentHost.AttachMetaData(IDTSComponentMetaData100 metadata, IDTSBufferManager100 bufferManager, IDTSVariableDispenser100 variableDispenser)
        {
            ComponentMetaData = metadata;
            BufferManager = bufferManager;
            VariableDispenser = variableDispenser;
        }

        // Design time.
        /// <summary>Resets the component and gives it one input and one output synchronous with it (callers then use InputCollection(0)/OutputCollection(0)).</summary>
        public virtual void ProvideComponentProperties()
        {
            RemoveAllInputsOutputsAndCustomProperties();
            var input = ComponentMetaData.InputCollection.New();
            input.Name = "Input";
            var output = ComponentMetaData.OutputCollection.New();
            output.Name = "Output";
            output.SynchronousInputID = input.ID;
        }

        public void RemoveAllInputsOutputsAndCustomProperties()
        {
            ComponentMetaData.InputCollection.RemoveAll();
            ComponentMetaData.OutputCollection.RemoveAll();
            ComponentMetaData.CustomPropertyCollection.RemoveAll();
        }

        public virtual DTSValidationStatus Validate() =>
            ComponentMetaData.AreInputColumnsValid ? DTSValidationStatus.VS_ISVALID : DTSValidationStatus.VS_NEEDSNEWMETADATA;

        public virtual void ReinitializeMetaData()
        {
            if (!ComponentMetaData.AreInputColumnsValid) ComponentMetaData.RemoveInvalidInputColumns();
        }

        public virtual void AcquireConnections(object transaction) { }
        public virtual void ReleaseConnections() { }
        public virtual void PerformUpgrade(int pipelineVersion) { }

        public virtual IDTSCustomProperty100 SetComponentProperty(string propertyName, object propertyValue)
        {
            var property = ComponentMetaData.CustomPropertyCollection[propertyName];
            property.Value = propertyValue;
            return property;
        }

        public virtual IDTSInputColumn100 SetUsageType(int inputID, IDTSVirtualInput100 virtualInput, int lineageID, DTSUsageType usageType)
        {
            var input = ComponentMetaData.InputCollection.GetObjectByID(inputID);
            int index = virtualInput.SetUsageType(lineageID, usageType);
            return index < 0 ? null : input.InputColumnCollection[index];
        }

        public virtual IDTSInput100 InsertInput(DTSInsertPlacement insertPlacement, int inputID)
        {
            int at = ComponentMetaData.InputCollection.GetObjectIndexByID(inputID) + (insertPlacement == DTSInsertPlacement.IP_AFTER ? 1 : 0);
            return ComponentMetaData.InputCollection.NewAt(at);
        }

        public virtual IDTSOutput100 InsertOutput(DTSInsertPlacement insertPlacement, int outputID)
        {
            int at = ComponentMetaData.OutputCollection.GetObjectIndexByID(outputID) + (insertPlacement == DTSInsertPlacement.IP_AFTER ? 1 : 0);
            return ComponentMetaData.OutputCollection.NewAt(at);
        }

        public virtual void DeleteInput(int inputID) => ComponentMetaData.InputCollection.RemoveObjectByID(inputID);
        public virtual void DeleteOutput(int outputID) => ComponentMetaData.OutputCollection.RemoveObjectByID(outputID);

        public virtual IDTSOutputColumn100 InsertOutputColumnAt(int outputID, int outputColumnIndex, string name, string description)
        {
            var column = ComponentMetaData.OutputCollection.GetObjectByID(outputID).OutputColumnCollection.NewAt(outputColumnIndex);
            column.Name = name;
            column.Description = description;
            return column;
        }

        public virtual void DeleteOutputColumn(int outputID, int outputColumnID) =>
            ComponentMetaData.OutputCollection.GetObjectByID(outputID).OutputColumnCollection.RemoveObjectByID(outputColumnID);

        public virtual void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage) =>
            ComponentMetaData.OutputCollection.GetObjectByID(iOutputID).OutputColumnCollection.GetObjectByID(iOutputColumnID).SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);

        public virtual IDTSExternalMetadataColumn100 InsertExternalMetadataColumnAt(int iID, int iExternalMetadataColumnIndex, string strName, string strDescription)
        {
            IDTSExternalMetadataColumnCollection100 columns = ComponentMetaData.InputCollection.Cast<IDTSInput100>().Any(i => i.ID == iID)
                ? ComponentMetaData.InputCollection.GetObjectByID(iID).ExternalMetadataColumnCollection
                : ComponentMetaData.OutputCollection.GetObjectByID(iID).ExternalMetadataColumnCollection;
            var column = columns.NewAt(iExternalMetadataColumnIndex);
            column.Name = strName;
            column.Description = strDescription;
            return column;
        }

        public virtual void SetExternalMetadataColumnDataTypeProperties(int iOutputID, int iExternalMetadataColumnID, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            var column = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID).ExternalMetadataColumnCollection.GetObjectByID(iExternalMetadataColumnID);
            column.DataType = eDataType; column.Length = iLength; column.Precision = iPrecision; column.Scale = iScale; column.CodePage = iCodePage;
        }

        public virtual void OnInputPathAttached(int inputID) { }
        public virtual void OnInputPathDetached(int inputID) { }
        public virtual void OnOutputPathAttached(int outputID) { }
        public virtual void OnDeletingInputColumn(int inputID, int inputColumnID) { }

        /// <summary>The inputs whose data the blocked input waits for (none by default).</summary>
        public virtual System.Collections.ObjectModel.Collection<int> GetDependentInputs(int blockedInputID) => new System.Collections.ObjectModel.Collection<int>();

        public virtual string DescribeRedirectedErrorCode(int iErrorCode) => ComponentMetaData.GetErrorDescription(iErrorCode);

        /// <summary>Finds the error output: its ID and its index in the output collection; false when there is none.</summary>
        public bool GetErrorOutputInfo(ref int errorOutputID, ref int errorOutputIndex)
        {
            for (int i = 0; i < ComponentMetaData.OutputCollection.Count; i++)
            {
                var output = ComponentMetaData.OutputCollection[i];
                if (!output.IsErrorOut) continue;
                errorOutputID = output.ID;
                errorOutputIndex = i;
                return true;
            }
            return false;
        }

        /// <summary>Adds an error output, synchronous with the given input (0: none) and in the given exclusion group.</summary>
        public void AddErrorOutput(string errorOutputName, int inputID, int exclusionGroup)
        {
            var output = ComponentMetaData.OutputCollection.New();
            output.Name = errorOutputName;
            output.IsErrorOut = true;
            output.SynchronousInputID = inputID;
            output.ExclusionGroup = exclusionGroup;
        }

        // Run time.
        // Called once the component is loaded, before design-time or run-time work (the Dynamics CRM destination overrides it).
        public virtual void Initialize() { }
        public virtual void PrepareForExecute() { }
        public virtual void PreExecute() { }
        public virtual void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers) { }
        public virtual void ProcessInput(int inputID, PipelineBuffer buffer) { }
        public virtual void PostExecute() { }
        public virtual void Cleanup() { }

        void IManagedComponentHost.PrimeOutput(int outputs, int[] outputIDs, IDTSBuffer100[] buffers) =>
            PrimeOutput(outputs, outputIDs, buffers.Select(b => b == null ? null : new PipelineBuffer(b, PipelineBufferMode.Output)).ToArray());

        void IManagedComponentHost.ProcessInput(int inputID, IDTSBuffer100 buffer) => ProcessInput(inputID, new PipelineBuffer(buffer, PipelineBufferMode.Input));

        // Type mapping between buffer types and managed types.
        public static Type BufferTypeToDataRecordType(DataType type)
        {
            switch (type)
            {
                case DataType.DT_BOOL: return typeof(bool);
                case DataType.DT_I1: return typeof(sbyte);
                case DataType.DT_UI1: return typeof(byte);
                case DataType.DT_I2: return typeof(short);
                case DataType.DT_UI2: return typeof(ushort);
                case DataType.DT_I4: return typeof(int);
                case DataType.DT_UI4: return typeof(uint);
                case DataType.DT_I8: return typeof(long);
                case DataType.DT_UI8: return typeof(ulong);
                case DataType.DT_R4: return typeof(float);
                case DataType.DT_R8: return typeof(double);
                case DataType.DT_CY:
                case DataType.DT_DECIMAL:
                case DataType.DT_NUMERIC: return typeof(decimal);
                case DataType.DT_DATE:
                case DataType.DT_DBDATE:
                case DataType.DT_DBTIMESTAMP:
                case DataType.DT_DBTIMESTAMP2:
                case DataType.DT_FILETIME: return typeof(DateTime);
                case DataType.DT_DBTIME:
                case DataType.DT_DBTIME2: return typeof(TimeSpan);
                case DataType.DT_DBTIMESTAMPOFFSET: return typeof(DateTimeOffset);
                case DataType.DT_GUID: return typeof(Guid);
                case DataType.DT_BYTES:
                case DataType.DT_IMAGE: return typeof(byte[]);
                case DataType.DT_STR:
                case DataType.DT_WSTR:
                case DataType.DT_TEXT:
                case DataType.DT_NTEXT: return typeof(string);
                default: throw new UnsupportedDataRecordTypeException("The buffer type " + type + " has no managed type.");
            }
        }

        public static DataType DataRecordTypeToBufferType(Type type)
        {
            switch (Type.GetTypeCode(type))
            {
                case TypeCode.Boolean: return DataType.DT_BOOL;
                case TypeCode.SByte: return DataType.DT_I1;
                case TypeCode.Byte: return DataType.DT_UI1;
                case TypeCode.Int16: return DataType.DT_I2;
                case TypeCode.UInt16: return DataType.DT_UI2;
                case TypeCode.Int32: return DataType.DT_I4;
                case TypeCode.UInt32: return DataType.DT_UI4;
                case TypeCode.Int64: return DataType.DT_I8;
                case TypeCode.UInt64: return DataType.DT_UI8;
                case TypeCode.Single: return DataType.DT_R4;
                case TypeCode.Double: return DataType.DT_R8;
                case TypeCode.Decimal: return DataType.DT_NUMERIC;
                case TypeCode.DateTime: return DataType.DT_DBTIMESTAMP;
                case TypeCode.String: return DataType.DT_WSTR;
            }
            if (type == typeof(Guid)) return DataType.DT_GUID;
            if (type == typeof(byte[])) return DataType.DT_BYTES;
            if (type == typeof(TimeSpan)) return DataType.DT_DBTIME2;
            if (type == typeof(DateTimeOffset)) return DataType.DT_DBTIMESTAMPOFFSET;
            throw new UnsupportedDataRecordTypeException("The type " + type + " has no buffer type.");
        }

        /// <summary>The buffer type the managed side reads a column as (the unsigned and date forms the managed types cannot hold exactly are widened).</summary>
        public static DataType ConvertBufferDataTypeToFitManaged(DataType type)
        {
            bool isLong = false;
            return ConvertBufferDataTypeToFitManaged(type, ref isLong);
        }

        public static DataType ConvertBufferDataTypeToFitManaged(DataType type, ref bool isLong)
        {
            switch (type)
            {
                case DataType.DT_DECIMAL: return DataType.DT_NUMERIC;
                case DataType.DT_DATE: return DataType.DT_DBTIMESTAMP;
                case DataType.DT_FILETIME: return DataType.DT_DBTIMESTAMP;
                case DataType.DT_DBDATE: return DataType.DT_DBTIMESTAMP;
                case DataType.DT_DBTIME: return DataType.DT_DBTIME2;
                case DataType.DT_STR: return DataType.DT_WSTR;
                case DataType.DT_TEXT: isLong = true; return DataType.DT_NTEXT;
                case DataType.DT_NTEXT:
                case DataType.DT_IMAGE: isLong = true; return type;
                default: return type;
            }
        }
    }
}
