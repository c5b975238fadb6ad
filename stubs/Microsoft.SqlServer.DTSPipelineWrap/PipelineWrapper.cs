// Stands in for the SSIS data flow COM interop assembly Microsoft.SqlServer.DTSPipelineWrap
// (namespace Microsoft.SqlServer.Dts.Pipeline.Wrapper): the "100" metadata interfaces and enums that the
// callers use. MetaData.cs holds the in-memory classes behind them.
using System;
using System.Collections;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace Microsoft.SqlServer.Dts.Pipeline.Wrapper
{
    public enum DTSValidationStatus { VS_ISVALID = 0, VS_ISBROKEN = 1, VS_NEEDSNEWMETADATA = 2, VS_ISCORRUPT = 3, VS_ERROR = 4, VS_ISDIRTY = 5 }
    public enum DTSUsageType { UT_READONLY = 0, UT_READWRITE = 1, UT_IGNORED = 2 }
    public enum DTSRowDisposition { RD_NotUsed = 0, RD_NotSet = RD_NotUsed, RD_IgnoreFailure = 1, RD_RedirectRow = 2, RD_FailComponent = 3 }
    public enum DTSInsertPlacement { IP_BEFORE = 0, IP_AFTER = 1 }
    public enum DTSCustomPropertyExpressionType { CPET_NONE = 0, CPET_NOTIFY = 1 }
    public enum DTSObjectType { }
    public enum DTSPersistState { PS_DEFAULT = 0, PS_PERSISTASHEX = 1, PS_PERSISTASCDATA = 2 }

    /// <summary>Description of one buffer column.</summary>
    public struct DTP_BUFFCOL
    {
        public DataType DataType;
        public int lMaxLength;
        public int lPrecision;
        public int lScale;
        public int lCodePage;
        public int lLineageID;
    }

    /// <summary>What every data flow object has: an ID, a name and a description.</summary>
    public interface IDTSObject100
    {
        int ID { get; }
        string Name { get; }
        string Description { get; }
        string IdentificationString { get; }
    }

    public interface IDTSCustomProperty100 : IDTSObject100
    {
        int ID { get; }
        string Name { get; set; }
        string Description { get; set; }
        object Value { get; set; }
        string TypeConverter { get; set; }
        string UITypeEditor { get; set; }
        DTSCustomPropertyExpressionType ExpressionType { get; set; }
        bool EncryptionRequired { get; set; }
        bool ContainsID { get; set; }
        DTSPersistState State { get; set; }
        string IdentificationString { get; }
    }

    public interface IDTSCustomPropertyCollection100 : IEnumerable
    {
        int Count { get; }
        IDTSCustomProperty100 this[object index] { get; }
        IDTSCustomProperty100 New();
        IDTSCustomProperty100 GetObjectByID(int lID);
        IDTSCustomProperty100 FindObjectByID(int lID);
        void RemoveObjectByID(int lID);
        void RemoveObjectByIndex(object index);
        void RemoveAll();
    }

    public interface IDTSColumnBase100 : IDTSObject100
    {
        int ID { get; }
        string Name { get; set; }
        string Description { get; set; }
        int LineageID { get; }
        DataType DataType { get; }
        int Length { get; }
        int Precision { get; }
        int Scale { get; }
        int CodePage { get; }
        int SortKeyPosition { get; set; }
        int ComparisonFlags { get; set; }
        int SpecialFlags { get; set; }
        DTSRowDisposition ErrorRowDisposition { get; set; }
        DTSRowDisposition TruncationRowDisposition { get; set; }
        string ErrorOrTruncationOperation { get; set; }
        string IdentificationString { get; }
        int ExternalMetadataColumnID { get; set; }
        IDTSCustomPropertyCollection100 CustomPropertyCollection { get; }
    }

    public interface IDTSInputColumn100 : IDTSColumnBase100
    {
        new int LineageID { get; set; }
        DTSUsageType UsageType { get; set; }
        string UpstreamComponentName { get; }
        int MappedColumnID { get; set; }
        bool IsValid { get; }
    }

    public interface IDTSOutputColumn100 : IDTSColumnBase100
    {
        new int LineageID { get; set; }
        int MappedColumnID { get; set; }
        void SetDataTypeProperties(DataType eDataType, int lLength, int lPrecision, int lScale, int lCodePage);
    }

    public interface IDTSExternalMetadataColumn100 : IDTSObject100
    {
        int ID { get; }
        string Name { get; set; }
        string Description { get; set; }
        DataType DataType { get; set; }
        int Length { get; set; }
        int Precision { get; set; }
        int Scale { get; set; }
        int CodePage { get; set; }
        int MappedColumnID { get; set; }
        string IdentificationString { get; }
        IDTSCustomPropertyCollection100 CustomPropertyCollection { get; }
    }

    public interface IDTSVirtualInputColumn100 : IDTSObject100
    {
        int ID { get; }
        string Name { get; }
        string Description { get; }
        int LineageID { get; }
        DataType DataType { get; }
        int Length { get; }
        int Precision { get; }
        int Scale { get; }
        int CodePage { get; }
        int SortKeyPosition { get; }
        int ComparisonFlags { get; }
        DTSUsageType UsageType { get; }
        string UpstreamComponentName { get; }
        string IdentificationString { get; }
        int SourceComponent { get; }
        bool IsAssociatedWithOutputColumn { get; }
    }

    public interface IDTSInputColumnCollection100 : IEnumerable
    {
        int Count { get; }
        IDTSInputColumn100 this[object index] { get; }
        IDTSInputColumn100 New();
        IDTSInputColumn100 GetObjectByID(int lID);
        IDTSInputColumn100 FindObjectByID(int lID);
        IDTSInputColumn100 GetInputColumnByLineageID(int lLineageID);
        IDTSInputColumn100 GetInputColumnByName(string bstrComponentName, string bstrColumnName);
        int GetObjectIndexByID(int lID);
        void RemoveObjectByID(int lID);
        void RemoveObjectByIndex(object index);
        void RemoveAll();
    }

    public interface IDTSOutputColumnCollection100 : IEnumerable
    {
        int Count { get; }
        IDTSOutputColumn100 this[object index] { get; }
        IDTSOutputColumn100 New();
        IDTSOutputColumn100 NewAt(int lIndex);
        IDTSOutputColumn100 GetObjectByID(int lID);
        IDTSOutputColumn100 FindObjectByID(int lID);
        IDTSOutputColumn100 GetOutputColumnByLineageID(int lLineageID);
        int GetObjectIndexByID(int lID);
        void RemoveObjectByID(int lID);
        void RemoveObjectByIndex(object index);
        void RemoveAll();
    }

    public interface IDTSExternalMetadataColumnCollection100 : IEnumerable
    {
        int Count { get; }
        bool IsUsed { get; set; }
        IDTSExternalMetadataColumn100 this[object index] { get; }
        IDTSExternalMetadataColumn100 New();
        IDTSExternalMetadataColumn100 NewAt(int lIndex);
        IDTSExternalMetadataColumn100 GetObjectByID(int lID);
        IDTSExternalMetadataColumn100 FindObjectByID(int lID);
        int GetObjectIndexByID(int lID);
        void RemoveObjectByID(int lID);
        void RemoveObjectByIndex(object index);
        void RemoveAll();
    }

    public interface IDTSVirtualInputColumnCollection100 : IEnumerable
    {
        int Count { get; }
        IDTSVirtualInputColumn100 this[object index] { get; }
        IDTSVirtualInputColumn100 GetObjectByID(int lID);
        IDTSVirtualInputColumn100 FindObjectByID(int lID);
        IDTSVirtualInputColumn100 GetVirtualInputColumnByLineageID(int lLineageID);
        IDTSVirtualInputColumn100 GetVirtualInputColumnByName(string bstrComponentName, string bstrColumnName);
        int GetObjectIndexByID(int lID);
    }

    public interface IDTSVirtualInput100
    {
        int ID { get; }
        string Name { get; }
        bool IsSorted { get; }
        IDTSVirtualInputColumnCollection100 VirtualInputColumnCollection { get; }
        int SetUsageType(int lLineageID, DTSUsageType eUsageType);
    }

    public interface IDTSInput100 : IDTSObject100
    {
        int ID { get; }
        string Name { get; set; }
        string Description { get; set; }
        int Buffer { get; }
        bool IsAttached { get; }
        bool IsSorted { get; }
        bool HasSideEffects { get; set; }
        bool Dangling { get; set; }
        int SourceLocale { get; }
        DTSRowDisposition ErrorRowDisposition { get; set; }
        DTSRowDisposition TruncationRowDisposition { get; set; }
        string ErrorOrTruncationOperation { get; set; }
        string IdentificationString { get; }
        IDTSComponentMetaData100 Component { get; }
        IDTSInputColumnCollection100 InputColumnCollection { get; }
        IDTSExternalMetadataColumnCollection100 ExternalMetadataColumnCollection { get; }
        IDTSCustomPropertyCollection100 CustomPropertyCollection { get; }
        IDTSVirtualInput100 GetVirtualInput();
    }

    public interface IDTSOutput100 : IDTSObject100
    {
        int ID { get; }
        string Name { get; set; }
        string Description { get; set; }
        int Buffer { get; }
        bool IsAttached { get; }
        bool IsErrorOut { get; set; }
        bool IsSorted { get; set; }
        bool HasSideEffects { get; set; }
        bool Dangling { get; set; }
        int SynchronousInputID { get; set; }
        int ExclusionGroup { get; set; }
        bool DeleteOutputOnPathDetached { get; set; }
        DTSRowDisposition ErrorRowDisposition { get; set; }
        DTSRowDisposition TruncationRowDisposition { get; set; }
        string ErrorOrTruncationOperation { get; set; }
        string IdentificationString { get; }
        IDTSComponentMetaData100 Component { get; }
        IDTSOutputColumnCollection100 OutputColumnCollection { get; }
        IDTSExternalMetadataColumnCollection100 ExternalMetadataColumnCollection { get; }
        IDTSCustomPropertyCollection100 CustomPropertyCollection { get; }
    }

    public interface IDTSInputCollection100 : IEnumerable
    {
        int Count { get; }
        IDTSInput100 this[object index] { get; }
        IDTSInput100 New();
        IDTSInput100 NewAt(int lIndex);
        IDTSInput100 GetObjectByID(int lID);
        IDTSInput100 FindObjectByID(int lID);
        int GetObjectIndexByID(int lID);
        void RemoveObjectByID(int lID);
        void RemoveObjectByIndex(object index);
        void RemoveAll();
    }

    public interface IDTSOutputCollection100 : IEnumerable
    {
        int Count { get; }
        IDTSOutput100 this[object index] { get; }
        IDTSOutput100 New();
        IDTSOutput100 NewAt(int lIndex);
        IDTSOutput100 GetObjectByID(int lID);
        IDTSOutput100 FindObjectByID(int lID);
        int GetObjectIndexByID(int lID);
        void RemoveObjectByID(int lID);
        void RemoveObjectByIndex(object index);
        void RemoveAll();
    }

    public interface IDTSRuntimeConnection100 : IDTSObject100
    {
        int ID { get; }
        string Name { get; set; }
        string Description { get; set; }
        string ConnectionManagerID { get; set; }
        IDTSConnectionManager100 ConnectionManager { get; set; }
        string IdentificationString { get; }
    }

    public interface IDTSRuntimeConnectionCollection100 : IEnumerable
    {
        int Count { get; }
        IDTSRuntimeConnection100 this[object index] { get; }
        IDTSRuntimeConnection100 New();
        IDTSRuntimeConnection100 GetObjectByID(int lID);
        IDTSRuntimeConnection100 FindObjectByID(int lID);
        int GetObjectIndexByID(int lID);
        void RemoveObjectByID(int lID);
        void RemoveObjectByIndex(object index);
        void RemoveAll();
    }

    /// <summary>A buffer of rows (the row store behind Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer).</summary>
    public interface IDTSBuffer100
    {
        int ID { get; }
        int ColumnCount { get; }
        int RowCount { get; }
        bool EndOfRowset { get; }
        DTP_BUFFCOL GetColumnInfo(int hCol);
        int AddRow();
        object GetValue(int row, int col);
        void SetValue(int row, int col, object value);
        void RemoveRow(int row);
        void DirectRow(int row, int outputID);
        void DirectErrorRow(int row, int outputID, int errorCode, int errorColumn);
        int GetRowOutput(int row);
        void SetEndOfRowset();
    }

    public interface IDTSBufferManager100
    {
        int FindColumnByLineageID(int hBufferType, int lLineageID);
        int GetColumnCount(int hBufferType);
        void GetColumnInfo(int hBufferType, int hCol, ref DTP_BUFFCOL pCol);
        IDTSBuffer100 CreateBuffer(int hBufferType, IDTSComponentMetaData100 pOwner);
    }

    public interface IDTSDesigntimeComponent100
    {
        void ProvideComponentProperties();
        DTSValidationStatus Validate();
        void ReinitializeMetaData();
        void AcquireConnections(object pTransaction);
        void ReleaseConnections();
        void PerformUpgrade(int lPipelineVersion);
        IDTSCustomProperty100 SetComponentProperty(string propertyName, object propertyValue);
        IDTSInputColumn100 SetUsageType(int lInputID, IDTSVirtualInput100 pIDTSVirtualInputObject, int lLineageID, DTSUsageType eUsageType);
        IDTSInput100 InsertInput(DTSInsertPlacement eInsertPlacement, int lInputID);
        IDTSOutput100 InsertOutput(DTSInsertPlacement eInsertPlacement, int lOutputID);
        void DeleteInput(int lInputID);
        void DeleteOutput(int lOutputID);
        IDTSOutputColumn100 InsertOutputColumnAt(int lOutputID, int lOutputColumnIndex, string strName, string strDescription);
        void DeleteOutputColumn(int lOutputID, int lOutputColumnID);
        void SetOutputColumnDataTypeProperties(int lOutputID, int lOutputColumnID, DataType eDataType, int lLength, int lPrecision, int lScale, int lCodePage);
        IDTSExternalMetadataColumn100 InsertExternalMetadataColumnAt(int lID, int lExternalMetadataColumnIndex, string strName, string strDescription);
        void OnInputPathAttached(int lInputID);
        void OnInputPathDetached(int lInputID);
        void OnDeletingInputColumn(int lInputID, int lInputColumnID);
    }

    /// <summary>What the data flow engine calls on a component while the data flow runs.</summary>
    public interface IDTSRuntimeComponent100
    {
        void PrepareForExecute();
        void PreExecute();
        void PrimeOutput(int outputs, int[] outputIDs, IDTSBuffer100[] buffers);
        void ProcessInput(int inputID, IDTSBuffer100 buffer);
        void PostExecute();
        void Cleanup();
    }

    public interface IDTSManagedComponentWrapper100 { }

    /// <summary>The design-time and run-time face of a managed component (coclass CManagedComponentWrapperClass).</summary>
    public interface CManagedComponentWrapper : IDTSDesigntimeComponent100, IDTSRuntimeComponent100, IDTSManagedComponentWrapper100 { }

    public interface IDTSComponentMetaData100 : IDTSObject100
    {
        int ID { get; }
        string Name { get; set; }
        string Description { get; set; }
        string ComponentClassID { get; set; }
        string ContactInfo { get; set; }
        int Version { get; set; }
        int LocaleID { get; set; }
        int PipelineVersion { get; set; }
        bool UsesDispositions { get; set; }
        bool ValidateExternalMetadata { get; set; }
        bool AreInputColumnsValid { get; }
        bool IsDefaultLocale { get; }
        DTSObjectType ObjectType { get; }
        string IdentificationString { get; }
        IDTSInputCollection100 InputCollection { get; }
        IDTSOutputCollection100 OutputCollection { get; }
        IDTSCustomPropertyCollection100 CustomPropertyCollection { get; }
        IDTSRuntimeConnectionCollection100 RuntimeConnectionCollection { get; }
        CManagedComponentWrapper Instantiate();
        DTSValidationStatus Validate();
        void RemoveInvalidInputColumns();
        string GetErrorDescription(int hrError);
        void FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext, out bool pbCancel);
        void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext);
        void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool pbFireAgain);
        void FireProgress(string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool pbFireAgain);
        void FireCustomEvent(string eventName, string eventText, ref object[] arguments, string subComponent, ref bool pbFireAgain);
        void IncrementPipelinePerfCounter(uint dwCounterID, uint dwIncrement);
    }

    public interface IDTSComponentMetaDataCollection100 : IEnumerable
    {
        int Count { get; }
        IDTSComponentMetaData100 this[object index] { get; }
        IDTSComponentMetaData100 New();
        IDTSComponentMetaData100 GetObjectByID(int lID);
        IDTSComponentMetaData100 FindObjectByID(int lID);
        void RemoveObjectByID(int lID);
    }

    public interface IDTSPath100 : IDTSObject100
    {
        int ID { get; }
        string Name { get; set; }
        string Description { get; set; }
        IDTSOutput100 StartPoint { get; }
        IDTSInput100 EndPoint { get; }
        void AttachPathAndPropagateNotifications(IDTSOutput100 pIDTSOutput, IDTSInput100 pIDTSInput);
    }

    public interface IDTSPathCollection100 : IEnumerable
    {
        int Count { get; }
        IDTSPath100 this[object index] { get; }
        IDTSPath100 New();
        IDTSPath100 GetObjectByID(int lID);
        IDTSPath100 FindObjectByID(int lID);
        void RemoveObjectByID(int lID);
    }

    public interface IDTSPipeline100
    {
        IDTSComponentMetaDataCollection100 ComponentMetaDataCollection { get; }
        IDTSPathCollection100 PathCollection { get; }
        IDTSComponentEvents100 Events { get; set; }
        IDTSVariableDispenser100 VariableDispenser { get; set; }
        bool AutoGenerateIDForNewObjects { get; set; }
        string BLOBTempStoragePath { get; set; }
        string BufferTempStoragePath { get; set; }
        int DefaultBufferMaxRows { get; set; }
        int DefaultBufferSize { get; set; }
        int EngineThreads { get; set; }
        bool RunInOptimizedMode { get; set; }
        object GetObjectByID(int lID);
    }

    /// <summary>The data flow task's inner object (coclass MainPipeClass).</summary>
    public interface MainPipe : IDTSPipeline100 { }
}
