// Stands in for the data flow object model of Microsoft.SqlServer.DTSPipelineWrap: in-memory component
// metadata (inputs, outputs, columns, custom properties, virtual inputs, runtime connections), paths,
// the buffer manager and in-memory row buffers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace Microsoft.SqlServer.Dts.Pipeline.Wrapper.InMemory
{
    internal static class Ids
    {
        private static int _next;
        public static int Next() => System.Threading.Interlocked.Increment(ref _next);
        public const int DTS_E_ELEMENTNOTFOUND = unchecked((int)0xC0010009);
    }

    /// <summary>A collection indexed by position or by name, as the metadata collections are.</summary>
    internal class Items<T> : IEnumerable where T : class
    {
        protected readonly List<T> List = new List<T>();
        private readonly Func<T, int> _id;
        private readonly Func<T, string> _name;

        public Items(Func<T, int> id, Func<T, string> name) { _id = id; _name = name; }

        public int Count => List.Count;
        public IEnumerator GetEnumerator() => List.ToList().GetEnumerator();
        public IEnumerable<T> All => List;

        public T this[object index]
        {
            get
            {
                if (index is string s)
                {
                    var found = List.FirstOrDefault(x => string.Equals(_name(x), s, StringComparison.OrdinalIgnoreCase));
                    if (found == null) throw new COMException("The element \"" + s + "\" cannot be found in the collection.", Ids.DTS_E_ELEMENTNOTFOUND);
                    return found;
                }
                int i = Convert.ToInt32(index);
                if (i < 0 || i >= List.Count) throw new COMException("The element " + i + " cannot be found in the collection.", Ids.DTS_E_ELEMENTNOTFOUND);
                return List[i];
            }
        }

        public T Add(T item, int at = -1)
        {
            if (at < 0 || at > List.Count) List.Add(item); else List.Insert(at, item);
            return item;
        }

        public T GetObjectByID(int id)
        {
            var found = List.FirstOrDefault(x => _id(x) == id);
            if (found == null) throw new COMException("The object with ID " + id + " cannot be found.", Ids.DTS_E_ELEMENTNOTFOUND);
            return found;
        }

        /// <summary>The object with that ID, or null when there is none.</summary>
        public T FindObjectByID(int id) => List.FirstOrDefault(x => _id(x) == id);

        public int GetObjectIndexByID(int id)
        {
            int i = List.FindIndex(x => _id(x) == id);
            if (i < 0) throw new COMException("The object with ID " + id + " cannot be found.", Ids.DTS_E_ELEMENTNOTFOUND);
            return i;
        }

        public void RemoveObjectByID(int id) => List.RemoveAt(GetObjectIndexByID(id));
        public void RemoveObjectByIndex(object index) => List.Remove(this[index]);
        public void RemoveAll() => List.Clear();
    }

    internal class CustomProperty : IDTSCustomProperty100
    {
        public int ID { get; } = Ids.Next();
        public string Name { get; set; }
        public string Description { get; set; }
        public object Value { get; set; }
        public string TypeConverter { get; set; }
        public string UITypeEditor { get; set; }
        public DTSCustomPropertyExpressionType ExpressionType { get; set; }
        public bool EncryptionRequired { get; set; }
        public bool ContainsID { get; set; }
        public DTSPersistState State { get; set; }
        public string IdentificationString => "Custom property \"" + Name + "\" (" + ID + ")";
    }

    internal class CustomPropertyCollection : Items<IDTSCustomProperty100>, IDTSCustomPropertyCollection100
    {
        public CustomPropertyCollection() : base(x => x.ID, x => x.Name) { }
        public IDTSCustomProperty100 New() => Add(new CustomProperty());
        IDTSCustomProperty100 IDTSCustomPropertyCollection100.this[object index] => this[index];
    }

    internal abstract class ColumnBase
    {
        public int ID { get; } = Ids.Next();
        public string Name { get; set; }
        public string Description { get; set; }
        public int SortKeyPosition { get; set; }
        public int ComparisonFlags { get; set; }
        public int SpecialFlags { get; set; }
        public DTSRowDisposition ErrorRowDisposition { get; set; }
        public DTSRowDisposition TruncationRowDisposition { get; set; }
        public string ErrorOrTruncationOperation { get; set; }
        public int ExternalMetadataColumnID { get; set; }
        public int MappedColumnID { get; set; }
        public IDTSCustomPropertyCollection100 CustomPropertyCollection { get; } = new CustomPropertyCollection();
        public string IdentificationString => "Column \"" + Name + "\" (" + ID + ")";
    }

    internal class OutputColumn : ColumnBase, IDTSOutputColumn100
    {
        public readonly Output Owner;
        public OutputColumn(Output owner) { Owner = owner; LineageID = ID; }
        public int LineageID { get; set; }
        public DataType DataType { get; private set; } = DataType.DT_WSTR;
        public int Length { get; private set; }
        public int Precision { get; private set; }
        public int Scale { get; private set; }
        public int CodePage { get; private set; }

        public void SetDataTypeProperties(DataType eDataType, int lLength, int lPrecision, int lScale, int lCodePage)
        {
            DataType = eDataType; Length = lLength; Precision = lPrecision; Scale = lScale; CodePage = lCodePage;
        }
    }

    internal class InputColumn : ColumnBase, IDTSInputColumn100
    {
        public readonly Input Owner;
        public InputColumn(Input owner) { Owner = owner; }
        public int LineageID { get; set; }
        public DTSUsageType UsageType { get; set; }
        private IDTSVirtualInputColumn100 Source => Owner.Virtual().FirstOrDefault(v => v.LineageID == LineageID);
        public DataType DataType => Source?.DataType ?? DataType.DT_EMPTY;
        public int Length => Source?.Length ?? 0;
        public int Precision => Source?.Precision ?? 0;
        public int Scale => Source?.Scale ?? 0;
        public int CodePage => Source?.CodePage ?? 0;
        public string UpstreamComponentName => Source?.UpstreamComponentName;
        public bool IsValid => Source != null;
    }

    internal class ExternalMetadataColumn : IDTSExternalMetadataColumn100
    {
        public int ID { get; } = Ids.Next();
        public string Name { get; set; }
        public string Description { get; set; }
        public DataType DataType { get; set; }
        public int Length { get; set; }
        public int Precision { get; set; }
        public int Scale { get; set; }
        public int CodePage { get; set; }
        public int MappedColumnID { get; set; }
        public string IdentificationString => "External column \"" + Name + "\" (" + ID + ")";
        public IDTSCustomPropertyCollection100 CustomPropertyCollection { get; } = new CustomPropertyCollection();
    }

    /// <summary>A column that an upstream output makes available to an input.</summary>
    internal class VirtualInputColumn : IDTSVirtualInputColumn100
    {
        private readonly IDTSOutputColumn100 _column;
        private readonly Input _input;
        public VirtualInputColumn(IDTSOutputColumn100 column, string upstream, Input input) { _column = column; UpstreamComponentName = upstream; _input = input; }
        public int ID => _column.ID;
        public string Name => _column.Name;
        public string Description => _column.Description;
        public int LineageID => _column.LineageID;
        public DataType DataType => _column.DataType;
        public int Length => _column.Length;
        public int Precision => _column.Precision;
        public int Scale => _column.Scale;
        public int CodePage => _column.CodePage;
        public int SortKeyPosition => _column.SortKeyPosition;
        public int ComparisonFlags => _column.ComparisonFlags;
        public string UpstreamComponentName { get; }
        public int SourceComponent => ((OutputColumn)_column).Owner.Owner.ID;
        public bool IsAssociatedWithOutputColumn => true;
        public string IdentificationString => "Virtual column \"" + Name + "\" (" + LineageID + ")";
        public DTSUsageType UsageType
        {
            get
            {
                var used = _input.Columns.All.Cast<InputColumn>().FirstOrDefault(c => c.LineageID == LineageID);
                return used == null ? DTSUsageType.UT_IGNORED : used.UsageType;
            }
        }
    }

    internal class VirtualInputColumnCollection : Items<IDTSVirtualInputColumn100>, IDTSVirtualInputColumnCollection100
    {
        public VirtualInputColumnCollection(IEnumerable<IDTSVirtualInputColumn100> columns) : base(x => x.ID, x => x.Name) { List.AddRange(columns); }
        IDTSVirtualInputColumn100 IDTSVirtualInputColumnCollection100.this[object index] => this[index];
        public IDTSVirtualInputColumn100 GetVirtualInputColumnByLineageID(int lLineageID) =>
            List.FirstOrDefault(c => c.LineageID == lLineageID) ?? throw new COMException("No virtual column with lineage ID " + lLineageID + ".", Ids.DTS_E_ELEMENTNOTFOUND);

        /// <summary>The column of that name; an empty component name matches any upstream component.</summary>
        public IDTSVirtualInputColumn100 GetVirtualInputColumnByName(string bstrComponentName, string bstrColumnName) =>
            List.FirstOrDefault(c => string.Equals(c.Name, bstrColumnName, StringComparison.OrdinalIgnoreCase)
                                     && (string.IsNullOrEmpty(bstrComponentName) || string.Equals(c.UpstreamComponentName, bstrComponentName, StringComparison.OrdinalIgnoreCase)))
            ?? throw new COMException("No virtual column named \"" + bstrColumnName + "\".", Ids.DTS_E_ELEMENTNOTFOUND);
    }

    internal class VirtualInput : IDTSVirtualInput100
    {
        private readonly Input _input;
        public VirtualInput(Input input) { _input = input; }
        public int ID => _input.ID;
        public string Name => _input.Name;
        public bool IsSorted => _input.IsSorted;
        public IDTSVirtualInputColumnCollection100 VirtualInputColumnCollection => new VirtualInputColumnCollection(_input.Virtual());

        /// <summary>Adds, changes or removes the input column for a virtual column; returns the column's index or -1.</summary>
        public int SetUsageType(int lLineageID, DTSUsageType eUsageType)
        {
            var source = _input.Virtual().FirstOrDefault(v => v.LineageID == lLineageID)
                         ?? throw new COMException("No virtual column with lineage ID " + lLineageID + ".", Ids.DTS_E_ELEMENTNOTFOUND);
            var existing = _input.Columns.All.Cast<InputColumn>().FirstOrDefault(c => c.LineageID == lLineageID);
            if (eUsageType == DTSUsageType.UT_IGNORED)
            {
                if (existing != null) _input.Columns.RemoveObjectByID(existing.ID);
                return -1;
            }
            if (existing == null)
            {
                existing = (InputColumn)_input.Columns.New();
                existing.LineageID = lLineageID;
                existing.Name = source.Name;
                existing.Description = source.Description;
            }
            existing.UsageType = eUsageType;
            return _input.Columns.GetObjectIndexByID(existing.ID);
        }
    }

    internal class InputColumnCollection : Items<IDTSInputColumn100>, IDTSInputColumnCollection100
    {
        private readonly Input _owner;
        public InputColumnCollection(Input owner) : base(x => x.ID, x => x.Name) { _owner = owner; }
        IDTSInputColumn100 IDTSInputColumnCollection100.this[object index] => this[index];
        public IDTSInputColumn100 New() => Add(new InputColumn(_owner));
        public IDTSInputColumn100 GetInputColumnByLineageID(int lLineageID) =>
            List.FirstOrDefault(c => c.LineageID == lLineageID) ?? throw new COMException("No input column with lineage ID " + lLineageID + ".", Ids.DTS_E_ELEMENTNOTFOUND);

        /// <summary>The column of that name; an empty component name matches any upstream component.</summary>
        public IDTSInputColumn100 GetInputColumnByName(string bstrComponentName, string bstrColumnName) =>
            List.FirstOrDefault(c => string.Equals(c.Name, bstrColumnName, StringComparison.OrdinalIgnoreCase)
                                     && (string.IsNullOrEmpty(bstrComponentName) || string.Equals(c.UpstreamComponentName, bstrComponentName, StringComparison.OrdinalIgnoreCase)))
            ?? throw new COMException("No input column named \"" + bstrColumnName + "\".", Ids.DTS_E_ELEMENTNOTFOUND);
    }

    internal class OutputColumnCollection : Items<IDTSOutputColumn100>, IDTSOutputColumnCollection100
    {
        private readonly Output _owner;
        public OutputColumnCollection(Output owner) : base(x => x.ID, x => x.Name) { _owner = owner; }
        IDTSOutputColumn100 IDTSOutputColumnCollection100.this[object index] => this[index];
        public IDTSOutputColumn100 New() => Add(new OutputColumn(_owner));
        public IDTSOutputColumn100 NewAt(int lIndex) => Add(new OutputColumn(_owner), lIndex);
        public IDTSOutputColumn100 GetOutputColumnByLineageID(int lLineageID) =>
            List.FirstOrDefault(c => c.LineageID == lLineageID) ?? throw new COMException("No output column with lineage ID " + lLineageID + ".", Ids.DTS_E_ELEMENTNOTFOUND);
    }

    internal class ExternalMetadataColumnCollection : Items<IDTSExternalMetadataColumn100>, IDTSExternalMetadataColumnCollection100
    {
        public ExternalMetadataColumnCollection() : base(x => x.ID, x => x.Name) { }
        public bool IsUsed { get; set; }
        IDTSExternalMetadataColumn100 IDTSExternalMetadataColumnCollection100.this[object index] => this[index];
        public IDTSExternalMetadataColumn100 New() => Add(new ExternalMetadataColumn());
        public IDTSExternalMetadataColumn100 NewAt(int lIndex) => Add(new ExternalMetadataColumn(), lIndex);
    }

    internal class Input : IDTSInput100
    {
        public readonly ComponentMetaData Owner;
        public Input(ComponentMetaData owner) { Owner = owner; Columns = new InputColumnCollection(this); }
        public int ID { get; } = Ids.Next();
        public string Name { get; set; }
        public string Description { get; set; }
        public int Buffer { get; } = Ids.Next();
        public Output Upstream { get; set; }
        public bool IsAttached => Upstream != null;
        public bool IsSorted => Upstream != null && Upstream.IsSorted;
        public bool HasSideEffects { get; set; }
        public bool Dangling { get; set; }
        public int SourceLocale => Upstream?.Owner.LocaleID ?? Owner.LocaleID;
        public DTSRowDisposition ErrorRowDisposition { get; set; }
        public DTSRowDisposition TruncationRowDisposition { get; set; }
        public string ErrorOrTruncationOperation { get; set; }
        public string IdentificationString => Owner.Name + ".Inputs[" + Name + "]";
        public IDTSComponentMetaData100 Component => Owner;
        public readonly InputColumnCollection Columns;
        public IDTSInputColumnCollection100 InputColumnCollection => Columns;
        public IDTSExternalMetadataColumnCollection100 ExternalMetadataColumnCollection { get; } = new ExternalMetadataColumnCollection();
        public IDTSCustomPropertyCollection100 CustomPropertyCollection { get; } = new CustomPropertyCollection();
        public IDTSVirtualInput100 GetVirtualInput() => new VirtualInput(this);

        /// <summary>The columns the attached upstream output makes available here.</summary>
        public List<IDTSVirtualInputColumn100> Virtual() =>
            Upstream == null ? new List<IDTSVirtualInputColumn100>()
                             : Upstream.Available().Select(c => (IDTSVirtualInputColumn100)new VirtualInputColumn(c, ((OutputColumn)c).Owner.Owner.Name, this)).ToList();
    }

    internal class Output : IDTSOutput100
    {
        public readonly ComponentMetaData Owner;
        private readonly int _ownBuffer = Ids.Next();
        public Output(ComponentMetaData owner) { Owner = owner; Columns = new OutputColumnCollection(this); }
        public int ID { get; } = Ids.Next();
        public string Name { get; set; }
        public string Description { get; set; }
        public int Buffer => SynchronousInputID != 0 ? Owner.Inputs.GetObjectByID(SynchronousInputID).Buffer : _ownBuffer;
        public bool IsAttached => Owner.Pipe != null && Owner.Pipe.Paths.All.Any(p => p.StartPoint == this);
        public bool IsErrorOut { get; set; }
        public bool IsSorted { get; set; }
        public bool HasSideEffects { get; set; }
        public bool Dangling { get; set; }
        public int SynchronousInputID { get; set; }
        public int ExclusionGroup { get; set; }
        public bool DeleteOutputOnPathDetached { get; set; }
        public DTSRowDisposition ErrorRowDisposition { get; set; }
        public DTSRowDisposition TruncationRowDisposition { get; set; }
        public string ErrorOrTruncationOperation { get; set; }
        public string IdentificationString => Owner.Name + ".Outputs[" + Name + "]";
        public IDTSComponentMetaData100 Component => Owner;
        public readonly OutputColumnCollection Columns;
        public IDTSOutputColumnCollection100 OutputColumnCollection => Columns;
        public IDTSExternalMetadataColumnCollection100 ExternalMetadataColumnCollection { get; } = new ExternalMetadataColumnCollection();
        public IDTSCustomPropertyCollection100 CustomPropertyCollection { get; } = new CustomPropertyCollection();

        /// <summary>The columns that flow out of this output: its own, and for a synchronous output those of its input.</summary>
        public List<IDTSOutputColumn100> Available()
        {
            var list = new List<IDTSOutputColumn100>();
            if (SynchronousInputID != 0)
            {
                var input = (Input)Owner.Inputs.GetObjectByID(SynchronousInputID);
                if (input.Upstream != null) list.AddRange(input.Upstream.Available());
            }
            list.AddRange(Columns.All);
            return list;
        }
    }

    internal class InputCollection : Items<IDTSInput100>, IDTSInputCollection100
    {
        private readonly ComponentMetaData _owner;
        public InputCollection(ComponentMetaData owner) : base(x => x.ID, x => x.Name) { _owner = owner; }
        IDTSInput100 IDTSInputCollection100.this[object index] => this[index];
        public IDTSInput100 New() => Add(new Input(_owner));
        public IDTSInput100 NewAt(int lIndex) => Add(new Input(_owner), lIndex);
    }

    internal class OutputCollection : Items<IDTSOutput100>, IDTSOutputCollection100
    {
        private readonly ComponentMetaData _owner;
        public OutputCollection(ComponentMetaData owner) : base(x => x.ID, x => x.Name) { _owner = owner; }
        IDTSOutput100 IDTSOutputCollection100.this[object index] => this[index];
        public IDTSOutput100 New() => Add(new Output(_owner));
        public IDTSOutput100 NewAt(int lIndex) => Add(new Output(_owner), lIndex);
    }

    internal class RuntimeConnection : IDTSRuntimeConnection100
    {
        public int ID { get; } = Ids.Next();
        public string Name { get; set; }
        public string Description { get; set; }
        public string ConnectionManagerID { get; set; }
        public IDTSConnectionManager100 ConnectionManager { get; set; }
        public string IdentificationString => "Connection \"" + Name + "\" (" + ID + ")";
    }

    internal class RuntimeConnectionCollection : Items<IDTSRuntimeConnection100>, IDTSRuntimeConnectionCollection100
    {
        public RuntimeConnectionCollection() : base(x => x.ID, x => x.Name) { }
        IDTSRuntimeConnection100 IDTSRuntimeConnectionCollection100.this[object index] => this[index];
        public IDTSRuntimeConnection100 New() => Add(new RuntimeConnection());
    }

    /// <summary>What a managed component offers the wrapper (implemented by PipelineComponent).</summary>
    internal interface IManagedComponentHost
    {
        void AttachMetaData(IDTSComponentMetaData100 metadata, IDTSBufferManager100 bufferManager, IDTSVariableDispenser100 variableDispenser);
        void PrepareForExecute();
        void PreExecute();
        void PrimeOutput(int outputs, int[] outputIDs, IDTSBuffer100[] buffers);
        void ProcessInput(int inputID, IDTSBuffer100 buffer);
        void PostExecute();
        void Cleanup();
    }

    internal class ComponentMetaData : IDTSComponentMetaData100
    {
        public readonly MainPipeClass Pipe;
        private CManagedComponentWrapperClass _wrapper;
        public ComponentMetaData(MainPipeClass pipe) { Pipe = pipe; Inputs = new InputCollection(this); Outputs = new OutputCollection(this); }
        public int ID { get; } = Ids.Next();
        public string Name { get; set; }
        public string Description { get; set; }
        public string ComponentClassID { get; set; }
        public string ContactInfo { get; set; }
        public int Version { get; set; }
        public int LocaleID { get; set; } = System.Globalization.CultureInfo.CurrentCulture.LCID;
        public int PipelineVersion { get; set; }
        public bool UsesDispositions { get; set; }
        public bool ValidateExternalMetadata { get; set; } = true;
        public string IdentificationString => Name;
        public bool IsDefaultLocale => LocaleID == System.Globalization.CultureInfo.CurrentCulture.LCID;
        public DTSObjectType ObjectType => 0;
        public readonly InputCollection Inputs;
        public readonly OutputCollection Outputs;
        public IDTSInputCollection100 InputCollection => Inputs;
        public IDTSOutputCollection100 OutputCollection => Outputs;
        public IDTSCustomPropertyCollection100 CustomPropertyCollection { get; } = new CustomPropertyCollection();
        public IDTSRuntimeConnectionCollection100 RuntimeConnectionCollection { get; } = new RuntimeConnectionCollection();

        public bool AreInputColumnsValid =>
            Inputs.All.Cast<Input>().All(i => i.Columns.All.All(c => i.Virtual().Any(v => v.LineageID == c.LineageID)));

        public void RemoveInvalidInputColumns()
        {
            foreach (Input input in Inputs.All.Cast<Input>())
                foreach (var column in input.Columns.All.ToList())
                    if (!input.Virtual().Any(v => v.LineageID == column.LineageID)) input.Columns.RemoveObjectByID(column.ID);
        }

        /// <summary>Creates the managed component named by the UserComponentTypeName property (or the class ID) and wraps it.</summary>
        public CManagedComponentWrapper Instantiate()
        {
            if (_wrapper != null) return _wrapper;
            string typeName = null;
            var userType = CustomPropertyCollection.Cast<IDTSCustomProperty100>().FirstOrDefault(p => p.Name == "UserComponentTypeName");
            if (userType != null && userType.Value != null) typeName = userType.Value.ToString();
            if (string.IsNullOrEmpty(typeName)) typeName = ComponentClassID;
            var type = FindType(typeName) ?? throw new COMException("The component type \"" + typeName + "\" cannot be loaded.", unchecked((int)0xC0048021));
            object component = Activator.CreateInstance(type);
            if (userType == null && !string.IsNullOrEmpty(ComponentClassID))
            {
                var p = CustomPropertyCollection.New();
                p.Name = "UserComponentTypeName";
                p.Value = type.AssemblyQualifiedName;
            }
            _wrapper = new CManagedComponentWrapperClass(component);
            if (component is IManagedComponentHost host)
                host.AttachMetaData(this, Pipe?.BufferManager, Pipe?.VariableDispenser);
            return _wrapper;
        }

        internal CManagedComponentWrapperClass Wrapper => _wrapper;

        /// <summary>Asks the component itself (instantiated on demand) to validate this metadata.</summary>
        public DTSValidationStatus Validate() => Instantiate().Validate();

        private static Type FindType(string name)
        {
            if (string.IsNullOrEmpty(name)) return null;
            var type = Type.GetType(name, false);
            if (type != null) return type;
            string shortName = name.Split(',')[0].Trim();
            foreach (var asm in AppDomain.CurrentDomain.GetAssemblies())
            {
                type = asm.GetType(shortName, false);
                if (type != null) return type;
            }
            return null;
        }

        public string GetErrorDescription(int hrError) => new COMException(null, hrError).Message;

        private IDTSComponentEvents100 Events => Pipe?.Events;

        public void FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext, out bool pbCancel)
        {
            pbCancel = false;
            if (Events != null) Events.FireError(errorCode, subComponent, description, helpFile, helpContext, out pbCancel);
            else Console.Error.WriteLine("Error: " + subComponent + ": " + description);
        }

        public void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext)
        {
            if (Events != null) Events.FireWarning(warningCode, subComponent, description, helpFile, helpContext);
            else Console.Error.WriteLine("Warning: " + subComponent + ": " + description);
        }

        public void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool pbFireAgain)
        {
            if (Events != null) Events.FireInformation(informationCode, subComponent, description, helpFile, helpContext, ref pbFireAgain);
            else Console.WriteLine("Information: " + subComponent + ": " + description);
        }

        public void FireProgress(string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool pbFireAgain)
        {
            if (Events != null) Events.FireProgress(progressDescription, percentComplete, progressCountLow, progressCountHigh, subComponent, ref pbFireAgain);
        }

        public void FireCustomEvent(string eventName, string eventText, ref object[] arguments, string subComponent, ref bool pbFireAgain)
        {
            if (Events != null) Events.FireCustomEvent(eventName, eventText, ref arguments, subComponent, ref pbFireAgain);
        }

        public Dictionary<uint, long> PerfCounters { get; } = new Dictionary<uint, long>();

        public void IncrementPipelinePerfCounter(uint dwCounterID, uint dwIncrement)
        {
            PerfCounters.TryGetValue(dwCounterID, out var value);
            PerfCounters[dwCounterID] = value + dwIncrement;
        }
    }

    internal class ComponentMetaDataCollection : Items<IDTSComponentMetaData100>, IDTSComponentMetaDataCollection100
    {
        private readonly MainPipeClass _pipe;
        public ComponentMetaDataCollection(MainPipeClass pipe) : base(x => x.ID, x => x.Name) { _pipe = pipe; }
        IDTSComponentMetaData100 IDTSComponentMetaDataCollection100.this[object index] => this[index];
        public IDTSComponentMetaData100 New() => Add(new ComponentMetaData(_pipe));
    }

    internal class Path : IDTSPath100
    {
        public int ID { get; } = Ids.Next();
        public string Name { get; set; }
        public string Description { get; set; }
        public IDTSOutput100 StartPoint { get; private set; }
        public IDTSInput100 EndPoint { get; private set; }
        public string IdentificationString => "Path \"" + Name + "\" (" + ID + ")";

        public void AttachPathAndPropagateNotifications(IDTSOutput100 pIDTSOutput, IDTSInput100 pIDTSInput)
        {
            StartPoint = pIDTSOutput;
            EndPoint = pIDTSInput;
            var input = (Input)pIDTSInput;
            input.Upstream = (Output)pIDTSOutput;
            input.Owner.Wrapper?.OnInputPathAttached(input.ID);
        }
    }

    internal class PathCollection : Items<IDTSPath100>, IDTSPathCollection100
    {
        public PathCollection() : base(x => x.ID, x => x.Name) { }
        IDTSPath100 IDTSPathCollection100.this[object index] => this[index];
        public IDTSPath100 New() => Add(new Path());
    }

    /// <summary>Finds the columns of each buffer type: an input's buffer holds what its upstream output makes
    /// available plus the columns of the outputs synchronous to it; an asynchronous output's buffer holds its own columns.</summary>
    internal class BufferManager : IDTSBufferManager100
    {
        private readonly MainPipeClass _pipe;
        public BufferManager(MainPipeClass pipe) { _pipe = pipe; }

        private List<IDTSOutputColumn100> Columns(int bufferType)
        {
            foreach (var component in _pipe.All)
            {
                foreach (Input input in component.Inputs.All.Cast<Input>())
                {
                    if (input.Buffer != bufferType) continue;
                    var list = input.Upstream != null ? input.Upstream.Available() : new List<IDTSOutputColumn100>();
                    foreach (Output o in component.Outputs.All.Cast<Output>())
                        if (o.SynchronousInputID == input.ID) list.AddRange(o.Columns.All);
                    return list;
                }
                foreach (Output output in component.Outputs.All.Cast<Output>())
                    if (output.Buffer == bufferType) return output.Available();
            }
            throw new COMException("The buffer type " + bufferType + " is not known.", Ids.DTS_E_ELEMENTNOTFOUND);
        }

        public int FindColumnByLineageID(int hBufferType, int lLineageID)
        {
            int i = Columns(hBufferType).FindIndex(c => c.LineageID == lLineageID);
            if (i < 0) throw new COMException("The lineage ID " + lLineageID + " is not in buffer " + hBufferType + ".", Ids.DTS_E_ELEMENTNOTFOUND);
            return i;
        }

        public int GetColumnCount(int hBufferType) => Columns(hBufferType).Count;

        public void GetColumnInfo(int hBufferType, int hCol, ref DTP_BUFFCOL pCol) => pCol = Describe(Columns(hBufferType)[hCol]);

        public IDTSBuffer100 CreateBuffer(int hBufferType, IDTSComponentMetaData100 pOwner) =>
            new Buffer(hBufferType, Columns(hBufferType).Select(Describe).ToArray());

        private static DTP_BUFFCOL Describe(IDTSOutputColumn100 c) => new DTP_BUFFCOL
        {
            DataType = c.DataType, lMaxLength = c.Length, lPrecision = c.Precision, lScale = c.Scale, lCodePage = c.CodePage, lLineageID = c.LineageID
        };
    }

    /// <summary>Rows held in memory; each row remembers the output it was directed to.</summary>
    internal class Buffer : IDTSBuffer100
    {
        private readonly DTP_BUFFCOL[] _columns;
        private readonly List<object[]> _rows = new List<object[]>();
        private readonly List<int> _rowOutputs = new List<int>();

        public Buffer(int id, DTP_BUFFCOL[] columns) { ID = id; _columns = columns; }
        public int ID { get; }
        public int ColumnCount => _columns.Length;
        public int RowCount => _rows.Count;
        public bool EndOfRowset { get; private set; }
        public DTP_BUFFCOL GetColumnInfo(int hCol) => _columns[hCol];

        public int AddRow()
        {
            _rows.Add(new object[_columns.Length]);
            _rowOutputs.Add(0);
            return _rows.Count - 1;
        }

        public object GetValue(int row, int col) => _rows[row][col];
        public void SetValue(int row, int col, object value) => _rows[row][col] = value is DBNull ? null : value;
        public void RemoveRow(int row) { _rows.RemoveAt(row); _rowOutputs.RemoveAt(row); }
        public void DirectRow(int row, int outputID) => _rowOutputs[row] = outputID;

        public void DirectErrorRow(int row, int outputID, int errorCode, int errorColumn)
        {
            _rowOutputs[row] = outputID;
            ErrorCodes[row] = errorCode;
            ErrorColumns[row] = errorColumn;
        }

        public Dictionary<int, int> ErrorCodes { get; } = new Dictionary<int, int>();
        public Dictionary<int, int> ErrorColumns { get; } = new Dictionary<int, int>();
        public int GetRowOutput(int row) => _rowOutputs[row];
        public void SetEndOfRowset() => EndOfRowset = true;
    }
}
