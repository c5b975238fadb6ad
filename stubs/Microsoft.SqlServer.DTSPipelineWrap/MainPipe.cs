// Stands in for the public classes of the data flow object model of Microsoft.SqlServer.DTSPipelineWrap:
// the data flow (MainPipeClass) and the wrapper that drives a managed component (CManagedComponentWrapperClass).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper.InMemory;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace Microsoft.SqlServer.Dts.Pipeline.Wrapper
{
    /// <summary>The data flow: its components, the paths between them, and the buffers that carry the rows.</summary>
    public class MainPipeClass : MainPipe
    {
        internal readonly ComponentMetaDataCollection Components;
        internal readonly PathCollection Paths = new PathCollection();

        public MainPipeClass()
        {
            Components = new ComponentMetaDataCollection(this);
            BufferManager = new BufferManager(this);
        }

        public IDTSComponentMetaDataCollection100 ComponentMetaDataCollection => Components;
        public IDTSPathCollection100 PathCollection => Paths;

        /// <summary>Lays out the buffers and creates them (handed to each component it instantiates).</summary>
        public IDTSBufferManager100 BufferManager { get; }

        /// <summary>Where the components' events go; without one they are written to the console.</summary>
        public IDTSComponentEvents100 Events { get; set; }

        /// <summary>The variables the components may lock.</summary>
        public IDTSVariableDispenser100 VariableDispenser { get; set; }

        public bool AutoGenerateIDForNewObjects { get; set; } = true;
        public string BLOBTempStoragePath { get; set; }
        public string BufferTempStoragePath { get; set; }
        public int DefaultBufferMaxRows { get; set; } = 10000;
        public int DefaultBufferSize { get; set; } = 10485760;
        public int EngineThreads { get; set; } = 10;
        public bool RunInOptimizedMode { get; set; } = true;

        /// <summary>Finds a component, input, output, column or path of this data flow by its ID.</summary>
        public object GetObjectByID(int lID)
        {
            foreach (var c in All)
            {
                if (c.ID == lID) return c;
                foreach (Input i in c.Inputs.All.Cast<Input>())
                {
                    if (i.ID == lID) return i;
                    var col = i.Columns.All.FirstOrDefault(x => x.ID == lID);
                    if (col != null) return col;
                }
                foreach (Output o in c.Outputs.All.Cast<Output>())
                {
                    if (o.ID == lID) return o;
                    var col = o.Columns.All.FirstOrDefault(x => x.ID == lID);
                    if (col != null) return col;
                }
            }
            return (object)Paths.All.FirstOrDefault(p => p.ID == lID) ?? throw new COMException("The object with ID " + lID + " cannot be found.", Ids.DTS_E_ELEMENTNOTFOUND);
        }

        internal IEnumerable<ComponentMetaData> All => Components.All.Cast<ComponentMetaData>();
    }

    /// <summary>Drives a managed component: design-time calls pass straight through, run-time calls go through its host side.</summary>
    public class CManagedComponentWrapperClass : CManagedComponentWrapper
    {
        private readonly object _component;
        internal CManagedComponentWrapperClass(object component) { _component = component; }
        private IDTSDesigntimeComponent100 Design => (IDTSDesigntimeComponent100)_component;
        private IManagedComponentHost Run => (IManagedComponentHost)_component;

        public void ProvideComponentProperties() => Design.ProvideComponentProperties();
        public DTSValidationStatus Validate() => Design.Validate();
        public void ReinitializeMetaData() => Design.ReinitializeMetaData();
        public void AcquireConnections(object pTransaction) => Design.AcquireConnections(pTransaction);
        public void ReleaseConnections() => Design.ReleaseConnections();
        public void PerformUpgrade(int lPipelineVersion) => Design.PerformUpgrade(lPipelineVersion);
        public IDTSCustomProperty100 SetComponentProperty(string propertyName, object propertyValue) => Design.SetComponentProperty(propertyName, propertyValue);
        public IDTSInputColumn100 SetUsageType(int lInputID, IDTSVirtualInput100 pIDTSVirtualInputObject, int lLineageID, DTSUsageType eUsageType) => Design.SetUsageType(lInputID, pIDTSVirtualInputObject, lLineageID, eUsageType);
        public IDTSInput100 InsertInput(DTSInsertPlacement eInsertPlacement, int lInputID) => Design.InsertInput(eInsertPlacement, lInputID);
        public IDTSOutput100 InsertOutput(DTSInsertPlacement eInsertPlacement, int lOutputID) => Design.InsertOutput(eInsertPlacement, lOutputID);
        public void DeleteInput(int lInputID) => Design.DeleteInput(lInputID);
        public void DeleteOutput(int lOutputID) => Design.DeleteOutput(lOutputID);
        public IDTSOutputColumn100 InsertOutputColumnAt(int lOutputID, int lOutputColumnIndex, string strName, string strDescription) => Design.InsertOutputColumnAt(lOutputID, lOutputColumnIndex, strName, strDescription);
        public void DeleteOutputColumn(int lOutputID, int lOutputColumnID) => Design.DeleteOutputColumn(lOutputID, lOutputColumnID);
        public void SetOutputColumnDataTypeProperties(int lOutputID, int lOutputColumnID, DataType eDataType, int lLength, int lPrecision, int lScale, int lCodePage) => Design.SetOutputColumnDataTypeProperties(lOutputID, lOutputColumnID, eDataType, lLength, lPrecision, lScale, lCodePage);
        public IDTSExternalMetadataColumn100 InsertExternalMetadataColumnAt(int lID, int lExternalMetadataColumnIndex, string strName, string strDescription) => Design.InsertExternalMetadataColumnAt(lID, lExternalMetadataColumnIndex, strName, strDescription);
        public void OnInputPathAttached(int lInputID) => Design.OnInputPathAttached(lInputID);
        public void OnInputPathDetached(int lInputID) => Design.OnInputPathDetached(lInputID);
        public void OnDeletingInputColumn(int lInputID, int lInputColumnID) => Design.OnDeletingInputColumn(lInputID, lInputColumnID);

        public void PrepareForExecute() => Run.PrepareForExecute();
        public void PreExecute() => Run.PreExecute();
        public void PrimeOutput(int outputs, int[] outputIDs, IDTSBuffer100[] buffers) => Run.PrimeOutput(outputs, outputIDs, buffers);
        public void ProcessInput(int inputID, IDTSBuffer100 buffer) => Run.ProcessInput(inputID, buffer);
        public void PostExecute() => Run.PostExecute();
        public void Cleanup() => Run.Cleanup();
    }
}
